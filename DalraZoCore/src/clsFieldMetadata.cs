namespace DalraZo.Core
{
    /// <summary>A dashboard field's unit type and display format (the site info's unit-types table).</summary>
    public class clsFieldMetadata
    {
        public string UnitType { get; set; }
        public string DisplayFormat { get; set; }
    }
}
