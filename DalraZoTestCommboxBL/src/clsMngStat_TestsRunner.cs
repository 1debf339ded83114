/*
 * Wraps the server calls that the commissioning tests and screens need: checking whether a serial
 * number is valid for registration, registering the box, and logging in. Each call is made only in
 * the matching runtime mode. Gateway calls post a JSON object of named parameters to a service
 * method on the configured web server, then unwrap reponseObj from the service envelope in the
 * reply. clsRunTestsResults carries the test list and completion flag back to the caller and
 * derives pass and fail counts from them.
 */
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using DalraZo.Contract;
using DalraZo.Core;
using DalraZo.GatewayBL;

using DalraZo.Helpers.Services;
using DalraZo.Helpers.Data;
using DalraZo.Helpers.Validation;
using DalraZo.TestCommbox.BL.TestTypes;
using Newtonsoft.Json;
using System.IO;
using System.Data;
using DalraZo.Helpers;

namespace DalraZo.TestCommbox.BL
{
    #region clsMngStat_TestsRunner

    /// <summary>
    /// מנהל סטטי על רשימת הבדיקות בהפעלה ראשונה
    /// </summary>
    public class clsMngStat_TestsRunner
    {
        /// <summary>
        /// Checkes the commbox.
        /// </summary>
        /// <param name="prmSerialNumber">The prm serial number.</param>
        /// <returns></returns>
        public static bool IsRegisterComboxValid(string prmSerialNumber)
        {
            bool prmIsRegistered = false;

            // Outside Gateway mode, or with no server URL, no request is sent and the answer is
            // false.
            if (clsMngStat_AppSettings.RuntimeMode == Contract.Enums.eRuntimeModes.Gateway && String.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL) == false)
            {
                var httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.GetLatestVersionWebServerUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/TestRunner_IsRegisterComboxValid"));
                httpWebRequest.ContentType = "text/json";
                httpWebRequest.Method = "POST";

                var data = new Dictionary<string, object>
                {
                    { "prmSerialNumber", prmSerialNumber }
                    
                };

                // The body is written and the stream closed before GetResponse sends the request.
                // A non-success HTTP status makes GetResponse throw WebException, which this
                // method does not catch.
                using (var streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
                {
                    string json = JsonConvert.SerializeObject(data);
                    streamWriter.Write(json);
                    streamWriter.Flush();
                    streamWriter.Close();
                }

                var httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
                using (var streamReader = new StreamReader(httpResponse.GetResponseStream()))
                {
                    string jsonStr = streamReader.ReadToEnd();

                    var json = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>>(jsonStr);

                    // Only an explicit isValid of true from the service gives true; a missing
                    // envelope or payload gives false.
                    prmIsRegistered = json != null && json.reponseObj != null && json.reponseObj.isValid;
                }
            }

            return prmIsRegistered;
        }

        /// <summary>
        /// Registers the combox.
        /// </summary>
        /// <param name="prmUser">The PRM user.</param>
        /// <param name="prmComments">The PRM comments.</param>
        /// <param name="prmSerialNumber">The PRM serial number.</param>
        /// <param name="prmVersionNumber">The PRM version number.</param>
        /// <returns></returns>
        /// <exception cref="System.Exception">Gateway registration failed.</exception>
        public static clsHelper_ServiceSaveReponse RegisterCombox(clsFarmUser prmUser, string prmComments, string prmSerialNumber, string prmVersionNumber)
        {
            // This default, with ID 0 and an empty list, is returned unchanged outside Gateway
            // mode or without a server URL, and no request is sent.
            clsHelper_ServiceSaveReponse saveResult = new clsHelper_ServiceSaveReponse(0, new List<clsValidationNotification>());
            if (clsMngStat_AppSettings.RuntimeMode == Contract.Enums.eRuntimeModes.Gateway && String.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL) == false)
            {
                var httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.GetLatestVersionWebServerUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/TestRunner_RegisterCombox"));
                httpWebRequest.ContentType = "text/json";
                httpWebRequest.Method = "POST";
                // The logged-in user's token is sent as a header, so prmUser must not be null on
                // this path.
                httpWebRequest.Headers.Add("userToken", prmUser.UserToken);
                if (prmComments == null)
                { prmComments = string.Empty; }

                var data = new Dictionary<string, object>
                {
                    { "prmComments", prmComments },
                    { "prmSerialNumber", prmSerialNumber },
                    { "prmVersionNumber", prmVersionNumber }
                };

                using (var streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
                {
                    string json = JsonConvert.SerializeObject(data);
                    streamWriter.Write(json);
                    streamWriter.Flush();
                    streamWriter.Close();
                }

                var httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
                using (var streamReader = new StreamReader(httpResponse.GetResponseStream()))
                {
                    string jsonStr = streamReader.ReadToEnd();

                    var json = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<clsHelper_ServiceSaveReponse>>(jsonStr);

                    // On a valid reply the serial number is saved locally before returning. Any
                    // other reply, including a null payload, throws. Callers therefore get a
                    // result only on success or when no request was made.
                    saveResult = json.reponseObj;

                    if(saveResult!= null && saveResult.isValid)
                    {
                        clsMngStat_GatewayDB.SaveComboxSerialNumber(prmSerialNumber);
                    }
                    else
                    {
                        throw new Exception("Gateway registration failed.");
                    }
                }
            }
            return saveResult;
        }

        /// <summary>
        /// Logins the specified PRM username.
        /// </summary>
        /// <param name="prmUsername">The PRM username.</param>
        /// <param name="prmPassword">The PRM password.</param>
        /// <returns></returns>
        public static clsCheckLoginResult Login(string prmUsername, string prmPassword)
        {
            // The result starts as GeneralError, which is returned as it is in any mode other than
            // Web, or Gateway with a server URL.
            clsCheckLoginResult loginResult = new clsCheckLoginResult() { ResultCode = Contract.Enums.eCheckLoginResultCode.GeneralError };

            if (clsMngStat_AppSettings.RuntimeMode == Contract.Enums.eRuntimeModes.Web)
            {
                Dictionary<string, object> dic = new Dictionary<string, object>();
                dic.Add("prmUsername", prmUsername);
                dic.Add("prmPassword", prmPassword);
                using (clsHelperMngIns_AdoDataSet adoDataSet = new clsHelperMngIns_AdoDataSet(clsMngStat_AppSettings.ConnectionString))
                {
                    // The stored procedure checks the credentials. Any returned row counts as
                    // success, and only the first row is used.
                    DataTable dt = adoDataSet.ExecuteSpDataTable("VelvonoWeb.TestUserLogin", dic);
                    if (dt != null && dt.Rows.Count > 0)
                    {
                        // success
                        DataRow r = dt.Rows[0];

                        // DisplayName joins the first and last name and trims the result, so a
                        // missing first name leaves just the last name. The token is a fresh GUID
                        // created locally for this session.
                        clsFarmUser userObj = new clsFarmUser()
                        {
                            ID = clsHelperMngStat_Convert.ChkNullInt(r["ID"]),
                            DisplayName = (r["FirstName"] + " " + r["LastName"]).Trim(),
                            UserName = clsHelperMngStat_Convert.ChkNullStr(r["Username"]),
                            EmailAddress = clsHelperMngStat_Convert.ChkNullStr(r["Email"]),
                            PhoneNumber = clsHelperMngStat_Convert.ChkNullStr(r["Phone"]),
                            UserToken = Guid.NewGuid().ToString()
                        };

                        // success
                        loginResult.FarmUser = userObj;
                        loginResult.ResultCode = Contract.Enums.eCheckLoginResultCode.Success;
                    }
                    else
                    {
                        // fail
                        loginResult.ResultMessage = "AP_Login_Message_Invalid_UserName_Password";
                    }
                }
            }
            else if (clsMngStat_AppSettings.RuntimeMode == Contract.Enums.eRuntimeModes.Gateway && String.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL) == false)
            {
                var httpWebRequest = (HttpWebRequest)WebRequest.Create(clsMngStat_AppSettings.GetLatestVersionWebServerUrl(clsMngStat_AppSettings.WebServerURL, "Services/AllServices.svc/TestRunner_Login"));
                httpWebRequest.ContentType = "text/json";
                httpWebRequest.Method = "POST";

                var data = new Dictionary<string, object>
                {
                    { "prmUsername", prmUsername },
                    { "prmPassword", prmPassword }
                };

                using (var streamWriter = new StreamWriter(httpWebRequest.GetRequestStream()))
                {
                    string json = JsonConvert.SerializeObject(data);
                    streamWriter.Write(json);
                    streamWriter.Flush();
                    streamWriter.Close();
                }

                var httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
                using (var streamReader = new StreamReader(httpResponse.GetResponseStream()))
                {
                    string jsonStr = streamReader.ReadToEnd();

                    var json = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<clsCheckLoginResult>>(jsonStr);

                    // The server's result replaces the local one entirely, so a null payload makes
                    // this method return null.
                    loginResult = json.reponseObj;
                }
            }

            // The user session is set only when a user came back, in either mode.
            if (loginResult != null && loginResult.FarmUser != null)
            {
                // set user session
                DalraZo.Core.clsFarmUser.SetUserSession(loginResult.FarmUser);
            }

            return loginResult;
        }
    }
    #endregion

    #region clsRunTestsResults

    /// <summary>
    /// תוצאות הרצת בדיקות
    /// </summary>
    public class clsRunTestsResults
    {
        #region Properties ------------------------------------------------------------
        /// <summary>
        /// סך תוצאות הבדיקות החיוביות
        /// </summary>
        public int TotalPass
        {
            // Counts only explicit true values. Tests still null (not run, or running) count in
            // neither total; for example, 3 true, 1 false and 1 null give 3 and 1.
            get
            {

                int count = 0;

                if (this.LstTestsResults != null)
                {
                    count = this.LstTestsResults.Where(e => e.OutIsPass == true).Count();
                }

                return count;
            }
        }

        /// <summary>
        /// סך תוצאות הבדיקות השליליות
        /// </summary>
        public int TotalFail
        {
            get
            {
                int count = 0;

                if (this.LstTestsResults != null)
                {
                    // Counts only explicit false values, so null outcomes are excluded.
                    count = this.LstTestsResults.Where(e => e.OutIsPass == false).Count();
                }

                return count;
            }
        }

        public List<ITestable> LstTestsResults { get; set; }
        /// <summary>
        /// Copied from the runner at the time of the progress call.
        /// </summary>
        public bool IsAllTestsCompleted { get; set; }
        #endregion

        #region Constructor -----------------------------------------------------------
        /// <summary>
        /// The list starts empty, so the counts read 0 on the objects that the run methods return.
        /// </summary>
        public clsRunTestsResults()
        {
            this.LstTestsResults = new List<ITestable>();
        }
        #endregion
    }
    #endregion
}
