// The ADO wrapper under the name the DalraZo callers use: the LorviNor.Helpers class of the same name (038) does the work.
namespace DalraZo.Helpers.Data
{
    public class clsHelperMngIns_AdoDataSet : LorviNor.Helpers.Data.clsHelperMngIns_AdoDataSet
    {
        public clsHelperMngIns_AdoDataSet(string prmConnStr) : base(prmConnStr)
        {
        }
    }
}
