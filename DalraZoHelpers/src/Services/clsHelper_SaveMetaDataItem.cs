/*
 * Holds one saved item's ID, object name and eSaveState.
 */
namespace DalraZo.Helpers.Services
{
    public class clsHelper_SaveMetaDataItem
    {
        public int ID { get; set; }

        public string ObjName { get; set; }

        public eSaveState SaveState { get; set; }
    }
}
