// The paths under the name the DalraZo callers use: the LorviNor.Helpers class of the same name does the work.
namespace DalraZo.Helpers
{
    public class clsHelperMngStat_Path : LorviNor.Helpers.clsHelperMngStat_Path
    {
    }
}
