using System.Collections.Generic;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Helpers.Services;
using DalraZo.Helpers.Validation;

namespace DalraZo.WebSite.Services.ServiceResults
{
    /// <summary>AllServices.AddNewAccounts' answer: the validation of each new account, and the user's accounts after.</summary>
    public class clsNewAccountsResponse
    {
        public clsHelper_ServiceSaveReponse clsHelper_ServiceSaveReponse { get; set; }
        public List<tb_Accounts> lstAccounts { get; set; }

        public clsNewAccountsResponse()
        {
            clsHelper_ServiceSaveReponse = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());
        }
    }
}
