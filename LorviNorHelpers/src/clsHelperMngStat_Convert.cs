namespace LorviNor.Helpers
{
    /// <summary>The null-safe conversions of SelveMex, under the name the updater's helpers call them by.</summary>
    public class clsHelperMngStat_Convert : SelveMex.Classes.Core.clsHelperMngStat_Convert
    {
    }
}
