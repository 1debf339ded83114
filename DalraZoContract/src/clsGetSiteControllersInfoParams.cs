/*
 * Parameter object carrying a user token and a client language index.
 */
namespace DalraZo.Contract
{
    public class clsGetSiteControllersInfoParams
    {
        public string UserToken { get; set; }
        public int ClientLanguageIndex { get; set; }
    }
}
