/*
 * Names six columns as byte values 0 to 5, with FromRow first and ReadonlyColumnName last.
 */
namespace DalnoMex
{
    public enum SecondaryMDT_COLUMNS : byte
    {
        FromRow,
        ToRow,
        GroupName,
        GroupData,
        ContainerID,
        ReadonlyColumnName
    }
}
