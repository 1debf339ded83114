/*
 * Handles routed HTTP requests whose "method" route value names the operation. The only supported
 * operation is "update": it reads the request body as JSON, deserializes it into a
 * clsLittleBirdHousesData and passes it to clsRNBLAPI_Gateway.SetLittleBirdHousesData. Every
 * outcome is written as one JSON object carrying an isSuccess flag. Unsupported names get a 404
 * with an errorMessage, and any exception gets a 500 with the exception's message.
 */
using System;
using System.IO;
using System.Web;
using Newtonsoft.Json;
using DalraZo.Core;
using DalraZo.Core.LittleBird;
using System.Collections.Generic;


namespace DalraZo.GatewayBL
{
    class clsLittleBirdFeedCastHttpHandler : IHttpHandler
    {
        /// <summary>
        /// Lookups use the lowercased route value, so entries here must be lowercase; "Update" and
        /// "UPDATE" both match "update".
        /// </summary>
        private static readonly HashSet<string> hsSupportedMethods = new HashSet<string>()
        {
            "update"
        };

        public void ProcessRequest(HttpContext prmContext)
        {
            // The reply starts as a failure, and only the update branch sets isSuccess to true, so
            // 404 and 500 replies carry false.
            Dictionary<string, object> jsonResponse = new Dictionary<string, object>
            {
                {"isSuccess", false},
            };

            prmContext.Response.ContentType = "application/json";
            prmContext.Response.Clear();
            prmContext.Response.ClearHeaders();
            prmContext.Response.ClearContent();

            try
            {
                // A missing "method" route value makes the indexer return null, so ToString throws
                // and the catch below answers 500.
                string methodName = prmContext.Request.RequestContext.RouteData.Values["method"].ToString();
                string methodNameLower = methodName.ToLower();
                if (hsSupportedMethods.Contains(methodNameLower))
                {
                    string strJsonData = null;
                    using (StreamReader reader = new StreamReader(prmContext.Request.InputStream))
                    {
                        strJsonData = reader.ReadToEnd();
                    }

                    switch (methodNameLower)
                    {
                        case "update":
                            // An empty or whitespace body skips the setter but is still reported
                            // as success.
                            if (!string.IsNullOrWhiteSpace(strJsonData))
                            {
                                // Malformed JSON throws here and is turned into a 500 by the catch
                                // below.
                                clsRNBLAPI_Gateway.SetLittleBirdHousesData(
                                    JsonConvert.DeserializeObject<clsLittleBirdHousesData>(strJsonData));
                            }

                            jsonResponse["message"] = "data received successfully";
                            jsonResponse["isSuccess"] = true;
                            break;

                        // Any name added to hsSupportedMethods without a case here still gets the
                        // same 404 reply as the else branch.
                        default:
                            prmContext.Response.StatusCode = 404;
                            jsonResponse["errorMessage"] = "method " + methodName + " not found";
                            break;
                    }
                }
                else
                {
                    prmContext.Response.StatusCode = 404;
                    jsonResponse["errorMessage"] = "method " + methodName + " not found";
                }
            }
            catch (Exception ex)
            {
                prmContext.Response.StatusCode = 500;
                // The client receives the raw exception message as errorMessage.
                jsonResponse["errorMessage"] = ex.Message;
            }

            prmContext.Response.Write(
                JsonConvert.SerializeObject(jsonResponse)
            );
        }

        /// <summary>
        /// The handler keeps no per-request instance state, only a static readonly set, so ASP.NET
        /// may reuse one instance.
        /// </summary>
        public bool IsReusable
        {
            get
            {
                return true;
            }
        }
    }
}
