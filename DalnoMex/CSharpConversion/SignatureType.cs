/*
 * MasterDB aliases System at 0 and TableDB aliases Program at 1, while DeviceMap is 2 and NONE is
 * 3.
 */
namespace DalnoMex
{
    public enum SignatureType
    {
        System,
        Program,
        MasterDB = System,
        TableDB = Program,
        DeviceMap,
        NONE
    }
}
