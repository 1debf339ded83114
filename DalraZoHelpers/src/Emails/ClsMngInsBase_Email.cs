/*
 * Sends SMTP mail described by a clsEmailData, using server settings fixed at construction.
 * SendMail first validates the To, Cc and Bcc lists, rewriting each on the data object to only its
 * valid addresses. The mail is sent only when validation produced no notifications. Sending builds
 * a MailMessage, sends it through a fresh SmtpClient and then disposes its attachments. Sending
 * can instead run on a background task, where failures are reported only through the supplied
 * logger. Static helpers normalise semicolon-separated address strings into the comma form
 * MailAddressCollection accepts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using System.Net.Mail;
using System.Net;
using DalraZo.Helpers.Validation;
using DalraZo.Helpers.Logger;
using DalraZo.Helpers.Data;

namespace DalraZo.Helpers.Emails
{
    public class clsMngInsBase_Email
    {
        #region " Public Static Functions "

        public static string AddEmailDelimitterToStr(string outStr)
        {
            if (string.IsNullOrWhiteSpace(outStr) == false)
            {
                if (outStr.EndsWith(";") == false)
                {
                    outStr += ";";
                }
            }

            return outStr;
        }

        #endregion " Public Static Functions "

        #region " Public Properties "

        public string SmtpServerName { get; private set; }
        public int SmtpPort { get; private set; }
        public bool EnableSsl { get; private set; }
        public string CredentialUserName { get; private set; }
        public string CredentialPassword { get; private set; }
        public string SystemFromEmailAddress { get; private set; }

        #endregion " Public Properties "

        /// <summary>
        /// Creates a new client on each call with credentials always attached; the caller owns it
        /// and must dispose it, as sendEmail does with a using block.
        /// </summary>
        public SmtpClient CreateSmtpClient()
        {
            SmtpClient sclMMSmtpClient = null;

            sclMMSmtpClient = new SmtpClient(SmtpServerName);
            sclMMSmtpClient.Port = SmtpPort;
            sclMMSmtpClient.EnableSsl = EnableSsl;
            sclMMSmtpClient.Credentials = new NetworkCredential(CredentialUserName, CredentialPassword);

            return sclMMSmtpClient;
        }

        #region " Ctors "

        public clsMngInsBase_Email(string prmSmtpServerName, int prmSmtpPort, bool prmEnableSsl, string prmCredentialUserName, string prmCredentialPassword, string prmSystemFromEmailAddress)
        {
            SmtpServerName = prmSmtpServerName;
            SmtpPort = prmSmtpPort;
            EnableSsl = prmEnableSsl;
            CredentialUserName = prmCredentialUserName;
            CredentialPassword = prmCredentialPassword;
            SystemFromEmailAddress = prmSystemFromEmailAddress;
        }

        #endregion " Ctors "

        #region " Public Functions "

        /// <summary>
        /// Sends synchronously on the calling thread, so no logger is needed.
        /// </summary>
        public List<clsValidationNotification> SendMail(clsEmailData prmEmailData)
        {
            return SendMail(prmEmailData, false, null);
        }

        /// <summary>
        /// In background mode this returns without waiting for the task, so the returned list
        /// cannot be relied on to hold that send's validation results.
        /// </summary>
        public List<clsValidationNotification> SendMail(clsEmailData prmEmailData, bool prmSendFromAnotherThread, clsHelperMngBase_Log prmLogger)
        {
            List<clsValidationNotification> outValidationResults = new List<clsValidationNotification>();

            if (prmSendFromAnotherThread)
            {
                var tskMail =
                  Task.Factory.StartNew(() =>
                  {
                      try
                      {
                          outValidationResults = sendEmail(prmEmailData);
                          if (outValidationResults.Count > 0)
                          {
                              string errStr = "";
                              foreach (var validationResult in outValidationResults)
                              {
                                  errStr += string.Format("'{0}': '{1}' '{2}'", validationResult.FieldName, validationResult.Message, Environment.NewLine);
                              }
                              // Validation notifications are turned into an exception so that they
                              // reach the logger through the same catch path as send failures;
                              // each line reads 'Field': 'Message'.
                              throw new Exception(errStr);
                          }
                      }
                      catch (Exception ex)
                      {
                          Dictionary<string, object> dctExceptionsInfo = new Dictionary<string, object>();
                          dctExceptionsInfo.Add("prmEmailData", prmEmailData);
                          dctExceptionsInfo.Add("prmSendFromAnotherThread", prmSendFromAnotherThread);
                          dctExceptionsInfo.Add("_smtpServerName", SmtpServerName);
                          dctExceptionsInfo.Add("_smtpPort", SmtpPort);
                          dctExceptionsInfo.Add("_enableSsl", EnableSsl);
                          dctExceptionsInfo.Add("_credentialUserName", CredentialUserName);
                          // The password is masked so that the logged context, which also includes
                          // the email data, never contains the credential.
                          dctExceptionsInfo.Add("_credentialPassword", "****");
                          string strErrMailMsg = "";
                          foreach (KeyValuePair<string, object> dctDataItem in dctExceptionsInfo)
                          {
                              strErrMailMsg += string.Format("'{0}': '{1}' '{2}'", dctDataItem.Key, dctDataItem.Value, Environment.NewLine);
                          }
                          Exception exShow = new Exception(strErrMailMsg, ex);
                          prmLogger.AddExceptionMessageToLog(exShow, "");
                      }
                  });
            }
            else
            {
                outValidationResults = sendEmail(prmEmailData);
            }

            return outValidationResults;
        }

        #endregion " Public Functions "

        #region " Private Functions "

        private List<clsValidationNotification> sendEmail(clsEmailData prmEmailData)
        {
            List<clsValidationNotification> validationResults = validateMailData(prmEmailData);
            // A single invalid address in any list blocks the whole message, even though the lists
            // were already filtered to their valid entries.
            if (validationResults.Count == 0)
            {
                var MailMessage = createMailMessage(prmEmailData);
                using (SmtpClient sclMMSmtpClient = CreateSmtpClient())
                {
                    sclMMSmtpClient.Send(MailMessage);
                }
                DisposeAttachments(MailMessage);
            }
            return validationResults;
        }

        private MailMessage createMailMessage(clsEmailData prmEmailData)
        {
            MailMessage msg = new MailMessage();

            msg.From = new MailAddress(prmEmailData.From);
            if (string.IsNullOrEmpty(prmEmailData.ReplyTo) == false)
            {
                msg.ReplyTo = new MailAddress(prmEmailData.ReplyTo);
            }
            // This check runs after validation, so it only sees lists that were already empty
            // before validation.
            if (string.IsNullOrEmpty(prmEmailData.To) && string.IsNullOrEmpty(prmEmailData.Cc) && string.IsNullOrEmpty(prmEmailData.Bcc))
            {
                throw new Exception("no valid addresses at the To, Cc and Bcc fileds");
            }

            if (string.IsNullOrEmpty(prmEmailData.To) == false)
            {
                msg.To.Add(ReplaceEmailDlmtrToComma(prmEmailData.To));
            }

            if (string.IsNullOrEmpty(prmEmailData.Cc) == false)
            {
                msg.CC.Add(ReplaceEmailDlmtrToComma(prmEmailData.Cc));
            }

            if (string.IsNullOrEmpty(prmEmailData.Bcc) == false)
            {
                msg.Bcc.Add(ReplaceEmailDlmtrToComma(prmEmailData.Bcc));
            }

            msg.Subject = prmEmailData.Subject;
            msg.Body = prmEmailData.Body;
            msg.BodyEncoding = Encoding.UTF8;
            msg.SubjectEncoding = Encoding.UTF8;
            msg.Priority = prmEmailData.Priority;

            if (prmEmailData.BodyTextType == eTextType.Html)
            {
                msg.IsBodyHtml = true;
            }
            else
            {
                msg.IsBodyHtml = false;
            }

            if (prmEmailData.Attachments != null && prmEmailData.Attachments.Length > 0)
            {
                foreach (string strAttchFilePath in prmEmailData.Attachments)
                {
                    // Each path is resolved through clsHelperMngStat_Path.GetFullPath before the
                    // attachment is created.
                    msg.Attachments.Add(new Attachment(clsHelperMngStat_Path.GetFullPath(strAttchFilePath)));
                }
            }

            return msg;
        }

        /// <summary>
        /// Called after a successful send to dispose each attachment and the attachment collection,
        /// releasing the resources tied to the attached files.
        /// </summary>
        private void DisposeAttachments(MailMessage mailMessage)
        {
            if (mailMessage == null || mailMessage.Attachments == null) return;
            foreach (Attachment attachment in mailMessage.Attachments)
            {
                attachment.Dispose();
            }
            mailMessage.Attachments.Dispose();
        }

        private List<clsValidationNotification> validateMailData(clsEmailData prmEmailData)
        {
            List<clsValidationNotification> validationResults = new List<clsValidationNotification>();
            if (string.IsNullOrEmpty(prmEmailData.To) == false)
            {
                // This writes back to the caller's data object, so after SendMail the To, Cc and
                // Bcc fields hold only addresses that passed validation.
                prmEmailData.To = checkMailAddresses("To", prmEmailData.To, ref validationResults);
            }
            if (string.IsNullOrEmpty(prmEmailData.Cc) == false)
            {
                prmEmailData.Cc = checkMailAddresses("Cc", prmEmailData.Cc, ref validationResults);
            }
            if (string.IsNullOrEmpty(prmEmailData.Bcc) == false)
            {
                prmEmailData.Bcc = checkMailAddresses("Bcc", prmEmailData.Bcc, ref validationResults);
            }
            return validationResults;
        }

        private string checkMailAddresses(string prmAddressTypeName, string prmEMailAddresses, ref List<clsValidationNotification> refLstValidateNotification)
        {
            List<string> lstValidMailAddresses = new List<string>();
            string[] addresses = prmEMailAddresses.Split(new char[] { ';' });
            foreach (string emailaddress in addresses)
            {
                if (string.IsNullOrWhiteSpace(emailaddress) == false)
                {
                    string failedMessage = string.Format("'{0}' is invalid emaill address", emailaddress);
                    if (clsHelperMngStat_Validations.ValidateEmail(prmAddressTypeName, emailaddress.Trim(), true, failedMessage, ref refLstValidateNotification))
                    {
                        lstValidMailAddresses.Add(emailaddress.Trim());
                    }
                }
            }
            return string.Join(";", lstValidMailAddresses);
        }

        #endregion " Private Functions "

        #region " Replace emailDirector "

        public static string ReplaceSemicommaToComma(string inputStr)
        {
            if (string.IsNullOrEmpty(inputStr) == false)
            {
                return inputStr.Replace(';', ',');
            }
            else
            {
                return inputStr;
            }
        }

        public static string ReplaceSpaceToComma(string inputStr)
        {
            if (string.IsNullOrEmpty(inputStr) == false)
            {
                var lstSplittedStr = inputStr.Split(new char[] { ' ' });
                StringBuilder strBuild = new StringBuilder();
                foreach (var str in lstSplittedStr)
                {
                    if (string.IsNullOrEmpty(str.Trim()) == false)
                    {
                        strBuild.Append(str);
                    }
                }
                return strBuild.ToString();
            }
            else
            {
                return inputStr;
            }
        }

        /// <summary>
        /// Semicolons are converted before spaces are dropped, so a mix of both delimiters ends up
        /// comma-separated.
        /// </summary>
        public static string ReplaceEmailDlmtrToComma(string inputStr)
        {
            return ReplaceSpaceToComma(ReplaceSemicommaToComma(inputStr));
        }

        #endregion " Replace emailDirector "

    }
}
