/*
 * Fetches content from a URL with HttpWebRequest and turns XML responses into DataSets.
 * TryGetDataFromUrl first probes the URL with CheckUrl's HEAD request, then downloads and parses
 * it through GetDataFromUrl, which reads the text via the GetUrlContentStr overloads. The shorter
 * overloads pass nulls for the options they omit down to the six-parameter version.
 * GetFixedUrlDtData reshapes one named table of the downloaded data into positional columns.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Net;
using System.Xml;

namespace DalraZo.Helpers
{
    /// <summary>
    /// Mng static for helping with the communictaion against url content
    /// </summary>
    public class clsHelperMngStat_Url
    {
        /// <summary>
        /// Returns false with a message when the probe fails or when the download or XML parsing
        /// throws; outDs stays null in both cases.
        /// </summary>
        public static bool TryGetDataFromUrl(string prmUrl, out DataSet outDs, out string outErrorMessage)
        {
            outDs = null;
            outErrorMessage = "";

            if (!CheckUrl(prmUrl, out outErrorMessage))
            {
                return false;
            }

            try
            {
                outDs = GetDataFromUrl(prmUrl);
            }
            catch (Exception)
            {
                // Every exception gets this XML-format message, including network failures during
                // the second request.
                outErrorMessage = "make sure that the url Data (that come from the url) is in format of XML.";
                return false;
            }

            return true;
        }

        public static bool CheckUrl(string prmUrl, out string outErrorMessage)
        {
            outErrorMessage = "";
            if (string.IsNullOrWhiteSpace(prmUrl))
            {
                outErrorMessage = "the url should not be not empty.";
                return false;
            }

            try
            {
                // The cast uses as, so a URL whose scheme does not give an HttpWebRequest leaves
                // request null and ends in the generic catch, as does a malformed URL.
                HttpWebRequest request = WebRequest.Create(prmUrl) as HttpWebRequest;
                // Timeout is in milliseconds, so the probe gives up after 5 seconds; HEAD asks for
                // headers only.
                request.Timeout = 5000;
                request.Method = "HEAD";

                HttpWebResponse response = request.GetResponse() as HttpWebResponse;
                int reponseCode = ((int)response.StatusCode);
                response.Close();

                // Codes 100 to 399 pass. HttpWebRequest throws WebException for error statuses, so
                // 4xx and 5xx replies normally reach the catch below. Any code outside both ranges
                // that does arrive here falls through to false with an empty message.
                if (reponseCode >= 100 && reponseCode < 400)
                {
                    return true;
                }
                else if (reponseCode >= 500 && reponseCode <= 510)
                {
                    outErrorMessage = string.Format("The remote server has thrown an internal error. Url is not valid: {0}", prmUrl);
                    return false;
                }
            }
            catch (WebException webex)
            {
                // ProtocolError means the server answered with an error status; timeouts and
                // connection failures carry other statuses and get the message below.
                if (webex.Status == WebExceptionStatus.ProtocolError)
                {
                    outErrorMessage = string.Format("The remote server returned an error status ({0}). Url is not valid: {1}", webex.Message, prmUrl);
                    return false;
                }
                outErrorMessage = string.Format("Unhandled status [{0}] returned for url: {1}", webex.Status, prmUrl);
            }
            catch (Exception)
            {
                outErrorMessage = string.Format("Could not test url {0}.", prmUrl);
            }

            return false;
        }

        /// <summary>
        /// Get data from url by standard{ XML } to DataSet
        /// </summary>
        public static DataSet GetDataFromUrl(string prmUrl)
        {
            DataSet dsReturned = new DataSet();
            string strContent = GetUrlContentStr(prmUrl);

            // Blank content yields an empty DataSet rather than an error.
            if (!string.IsNullOrWhiteSpace(strContent))
            {
                XmlTextReader xtr = new XmlTextReader(new StringReader(strContent));
                // With no resolver, external DTDs and entities referenced in the XML are not
                // fetched.
                xtr.XmlResolver = null;
                // ReadXml infers a schema from the XML, so table and column names come from its
                // element names.
                dsReturned.ReadXml(xtr);
            }

            return dsReturned;
        }

        public static string GetUrlContentStr(string prmUrl)
        {
            return GetUrlContentStr(prmUrl, false);
        }

        public static string GetUrlContentStr(string prmUrl, bool prmUseCradential)
        {
            return GetUrlContentStr(prmUrl,
                                    prmUseCradential: prmUseCradential,
                                    prmCookieContainer: null,
                                    prmContentType: null,
                                    prmWebRequestMethod: null,
                                    prmDicParams: null);
        }

        public static string GetUrlContentStr(string prmUrl,
                                              bool prmUseCradential,
                                              CookieContainer prmCookieContainer,
                                              string prmContentType,
                                              string prmWebRequestMethod,
                                              Dictionary<string, string> prmDicParams)
        {
            string strReturned = "";
            HttpWebRequest req = WebRequest.Create(prmUrl) as HttpWebRequest;

            if (prmUseCradential)
            {
                // DefaultCredentials is the security context the process runs under.
                req.Credentials = CredentialCache.DefaultCredentials;
            }

            if (prmCookieContainer != null)
            {
                req.CookieContainer = prmCookieContainer;
            }

            if (prmContentType != null)
            {
                req.ContentType = prmContentType;
            }

            if (prmWebRequestMethod != null)
            {
                req.Method = prmWebRequestMethod;
            }

            if (prmDicParams == null)
            {
                prmDicParams = new Dictionary<string, string>();
            }

            // The method is GET when prmWebRequestMethod is null. For any method other than GET or
            // HEAD, the parameters are sent as a JSON object body, so a POST with no parameters
            // sends "{}"; for GET and HEAD they are not sent at all.
            if (!string.Equals(req.Method, "GET", StringComparison.OrdinalIgnoreCase) &&
                !string.Equals(req.Method, "HEAD", StringComparison.OrdinalIgnoreCase))
            {
                // The body has to be written before GetResponse, which sends the request.
                using (var streamWriter = new StreamWriter(req.GetRequestStream()))
                {
                    string json = JsonConvert.SerializeObject(prmDicParams);
                    streamWriter.Write(json);
                    streamWriter.Flush();
                    streamWriter.Close();

                }
            }

            using (WebResponse resp = req.GetResponse())
            {
                using (Stream respstrm = resp.GetResponseStream())
                {
                    // StreamReader reads the whole response as text, using a byte order mark if
                    // one is present and otherwise decoding as UTF-8, whatever charset the
                    // response declares.
                    StreamReader strm = new StreamReader(respstrm);
                    strReturned = strm.ReadToEnd();
                }
            }

            return strReturned;
        }

        public static DataTable GetFixedUrlDtData(string url, string tableName)
        {
            DataSet ds = GetDataFromUrl(url);
            // The DataTableCollection indexer returns null for an unknown name, so a missing
            // tableName ends in a NullReferenceException on the next loop.
            DataTable inputDT = ds.Tables[tableName];
            DataTable dt = new DataTable("tb_Cells");

            foreach (DataColumn dc in inputDT.Columns)
            {
                DataColumn columnX = new DataColumn();
                // Columns are named by position, Col1, Col2 and so on, and typed as object so the
                // first row can hold names in any column.
                columnX.ColumnName = "Col" + (dt.Columns.Count + 1).ToString();
                dt.Columns.Add(columnX.ColumnName, typeof(System.Object));
            }

            //add header first row
            DataRow rowNameRow = dt.NewRow();
            // Row 0 of the result holds the source column names, so the data starts at the second
            // row.
            for (int i = 0; i < dt.Columns.Count; i++)
            {
                rowNameRow[i] = inputDT.Columns[i].ColumnName;
            }
            dt.Rows.Add(rowNameRow);

            foreach (DataRow dr in inputDT.Rows)
            {
                DataRow drN = dt.NewRow();
                // Values are copied by position: source column i goes to Col(i+1).
                drN.ItemArray = dr.ItemArray;
                dt.Rows.Add(drN);
            }

            return dt;
        }
    }
}
