namespace SelveMex.Enums
{
    /// <summary>
    /// used in UI Grid Binding
    /// </summary>
    public enum eDisplayStatus
    {
        eShowParameter = 0,
        sHideParameter = 1
    };
}
