/*
 * Group_Exist is 0, so a default value means the group exists.
 */
namespace DalnoMex
{
    public enum RelayGroupExistingStatus
    {
        Group_Exist,
        Group_Not_Exist
    }
}
