namespace LorviNor.Contract.Enums
{
    public enum eProductType
    {
        Unknown = 0,
        TouchController,
        Combox,
        CrossPlatform_Project,
        TP4Gateway,
        TP4NS,
        TP5
    }
}
