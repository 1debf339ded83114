/*
 * Byte levels run from OWNER at 0 to VISITOR at 6, the reverse of PasswordAuthentication's order.
 */
namespace DalnoMex
{
    public enum PasswordLevel : byte
    {
        OWNER,
        USER1,
        USER2,
        USER3,
        USER4,
        USER5,
        VISITOR
    }

}
