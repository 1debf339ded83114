namespace DalnoMex
{
    public enum PasswordAuthentication : byte
    {
        UNKNOWN = 0x00,
        /// <summary>
        /// Controller Visitor Password. 
        /// </summary>
        VISITOR,
        /// <summary>
        /// Controller User1 Password. 
        /// </summary>
        USER1,

        /// <summary>
        /// Controller User2 Password. 
        /// </summary>
        USER2,

        /// <summary>
        /// Controller User3 Password. 
        /// </summary>
        USER3,

        /// <summary>
        /// Controller User4 Password. 
        /// </summary>
        USER4,

        /// <summary>
        /// Controller User5 Password. 
        /// </summary>
        USER5,

        /// <summary>
        /// Controller Owner Password. 
        /// </summary>
        OWNER,
    }
}
