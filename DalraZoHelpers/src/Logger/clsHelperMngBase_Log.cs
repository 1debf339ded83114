// The logger base under the name the DalraZo callers use: the LorviNor.Helpers class of the same name, with its
// writers (clsHelper_LogWriterFile<TLogFieldType>, clsHelper_LogWriterDb<TLogFieldType>) and clsHelper_LogMessage, does the work.
namespace DalraZo.Helpers.Logger
{
    public abstract class clsHelperMngBase_Log : LorviNor.Helpers.Logger.clsHelperMngBase_Log
    {
    }
}
