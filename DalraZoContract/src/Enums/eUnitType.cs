namespace DalraZo.Contract.Enums
{
    /// <summary>
    /// The kind of unit a value is in, for clsMngStat_UnitsConverter.
    /// WOC: without offset correction. The second names are those the DalraZo core calls the same units by.
    /// </summary>
    public enum eUnitType
    {
        None = 0,
        Temperature,
        Temperature_Diff,
        Length,
        Length_WOC,
        Length_CM,
        Percent,
        Weight,
        Weight_WOC,
        Volume_Air,
        Volume_Fluid,
        Wind_Speed,
        Pressure,
        PressureAC2000,
        CapacityWeight,
        WaterPressure,
        Propane,

        Temperture = Temperature,
        TemperatureDifference = Temperature_Diff,
        LengthWOC = Length_WOC,
        LengthCM = Length_CM,
        Percentage = Percent,
        WeightWOC = Weight_WOC,
        Volume = Volume_Air,
        WindSpeed = Wind_Speed,
        Capacity = CapacityWeight
    }
}
