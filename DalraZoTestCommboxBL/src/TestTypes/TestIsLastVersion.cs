/*
 * Compares the version this test was built with against the latest product version reported by the
 * web server, and passes only when they match. RunTest first posts a JSON body to the server's
 * latest-version service, then reads the IsDiagnosticMode parameter that the runner places in
 * dicParams, and picks one of two comparison rules. In diagnostic mode a mismatch is explained
 * further by checking the local current-version folder and its info file. Otherwise a
 * Revision-only difference is reported as an old or new version, and any other difference is
 * reported as an old image.
 */
using System;
using System.IO;
using DalraZo.Contract;
using DalraZo.Core;
using DalraZo.Helpers;
using DalraZo.Helpers.Validation;
using Newtonsoft.Json;
using System.Net;
using System.Collections.Generic;
using DalraZo.Helpers.Services;

namespace DalraZo.TestCommbox.BL.TestTypes
{
    #region TestIsLastVersion

    /// <summary>
    /// בדיקת גרסה אחרונה
    /// </summary>
    public class TestIsLastVersion : clsTestAbstract
    {
        /// <summary>
        /// Parameterless form for serializers. versionNumber stays null, so RunTest fails in the
        /// Version constructor and returns false.
        /// </summary>
        public TestIsLastVersion() : base(0, null, null) { }

        #region Fields ----------------------------------------------------------------
        /// <summary>
        /// מספר הגרסה הנוכחית
        /// </summary>
        private string versionNumber;
        #endregion

        #region Constructor -----------------------------------------------------------
        public TestIsLastVersion(int prmTestID, string prmTestName, TestableGroup prmTestGroupObj, string prmVersionNumber)
            : base(prmTestID, prmTestName, prmTestGroupObj)
        {
            this.versionNumber = prmVersionNumber;
        }
        /// <summary>
        /// Builds a test with ID 0 and no group, for when only the version comparison is wanted.
        /// </summary>
        public TestIsLastVersion(string prmVersionNumber) : this(0, null, null, prmVersionNumber)
        {
        }

        #endregion


        #region Methods ---------------------------------------------------------------


        /// <summary>
        /// הרצת הבדיקה
        /// </summary>    
        /// <returns></returns>
        public override bool? RunTest()
        {
            bool? outIsPass = false;
            string lastVersionNumber = null;
            try
            {
                // With no server URL configured, no request is made and lastVersionNumber stays
                // null. The Version parse below then throws into the catch, which gives false.
                if (!string.IsNullOrWhiteSpace(clsMngStat_AppSettings.WebServerURL))
                {
                    var httpWebRequest = (HttpWebRequest)WebRequest.Create(new Uri(new Uri(clsMngStat_AppSettings.WebServerURL), "Services/AllServices.svc/TestRunner_GetLatestProductVersion"));
                    httpWebRequest.ContentType = "text/json";
                    httpWebRequest.Method = "POST";

                    var data = new Dictionary<string, object>
                    {
                        { "prmProductTypeID", 2 }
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

                        // The reply is a service envelope whose reponseObj carries the version
                        // string. A null envelope leaves lastVersionNumber null.
                        var json = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<string>>(jsonStr);

                        if (json != null)
                        {
                            lastVersionNumber = json.reponseObj;
                        }
                    }
                }


                bool isDiagnosticMode = false;

                if (this.dicParams.ContainsKey("IsDiagnosticMode"))
                {
                    // Boolean.Parse accepts the "True" or "False" text that the runner writes with
                    // bool.ToString. Any other text throws and is reported through the catch.
                    isDiagnosticMode = Boolean.Parse(this.dicParams["IsDiagnosticMode"]);
                }

                Version v1 = new Version(this.versionNumber);
                Version v2 = new Version(lastVersionNumber);

                if (isDiagnosticMode)
                {
                    if (v1 == v2)
                    {
                        outIsPass = true;
                    }
                    else
                    {
                        // A missing folder, or a missing info file below, stops the test with
                        // false. The message shows the path with the configured root removed.
                        if (!Directory.Exists(clsMngStat_LorviNor.C_CurrentVersionPath))
                        {
                            lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_CurrentVersionPathNotFound", Message = clsMngStat_LorviNor.C_CurrentVersionPath.Replace(clsMngStat_AppSettings.LorviNorPath, string.Empty) });
                            return outIsPass;
                        }

                        string path = Path.Combine(clsMngStat_LorviNor.C_CurrentVersionPath, clsMngStat_LorviNor.C_VersionInfoFilename);
                        if (!File.Exists(path))
                        {
                            lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_VersionInfoFileNotFound", Message = path.Replace(clsMngStat_AppSettings.LorviNorPath, string.Empty) });
                            return outIsPass;
                        }
                        else
                        {
                            // Both the folder and the file exist, so the mismatch is reported as
                            // old by default and switched to new when the local version is higher.
                            // The result stays false either way.
                            var validation = new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_VersionNumberIsOld", FieldName = "lorvinor", Message = lastVersionNumber };
                            if (v1 > v2)
                            {
                                validation.MessageLanguageKey = "AP_TestCommbox_VersionNumberIsNew";
                            }

                            lstValidations.Add(validation);
                        }
                    }
                }
                else
                {
                    if (v1.Major == v2.Major && v1.Minor == v2.Minor && v1.Build == v2.Build)
                    {
                        if (v1.Revision == v2.Revision)
                        {
                            outIsPass = true;
                        }
                        else
                        {
                            var validation = new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_VersionNumberIsOld", FieldName = "lorvinor", Message = lastVersionNumber };
                            if (v1 > v2)
                            {
                                validation.MessageLanguageKey = "AP_TestCommbox_VersionNumberIsNew";
                            }

                            lstValidations.Add(validation);
                        }
                    }
                    else
                    {
                        lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = "AP_TestCommbox_ImageIsOld", Message = lastVersionNumber });
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception, including a web error or a null version string, becomes a false
                // result with a validation holding the exception message.
                outIsPass = false;
                lstValidations.Add(new clsValidationNotification() { MessageLanguageKey = ex.Message });
            }

            return outIsPass;
        }
        #endregion
    }
    #endregion
}
