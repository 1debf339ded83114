namespace DalraZo.Contract.Enums
{
    public enum eHouseControllerType
    {
        Unknown = 0,
        TouchFarm_Pigs,
        TouchHen_Pigs,
        NovaTech_Pigs
    }

    public enum eHouseControllerModel
    {
    }

    public enum eHouseControllerMode
    {
        Unknown = 0,
        Pigs
    }
}
