/*
 * Keeps user-management settings in a static field set by Init and builds ADO dataset helpers from
 * its connection string. Init must run before CreateADOContext, or reading the connection string
 * throws NullReferenceException.
 */
using DalraZo.Helpers.Data;


namespace DalraZo.WebAppBL.VelvonoUsers.ManageUsers
{
    public static class clsGlobals
    {
        public static clsUserManagementSettings appSettingsObj;
        
        public static void Init(clsUserManagementSettings prmAppSettings)
        {
            appSettingsObj = prmAppSettings;
        }

        public static clsHelperMngIns_AdoDataSet CreateADOContext()
        {
            return new clsHelperMngIns_AdoDataSet(appSettingsObj.ConnectionString);
        }
    }
}
