/*
 * Sends e-mail over SMTP: clsEmailData carries the message fields, and clsMngInsBase_Email holds
 * the server settings and does the sending. SendMail calls sendEmail, which first runs
 * validateMailData. That step rewrites the To, Cc and Bcc fields of the passed clsEmailData in
 * place, keeping only the addresses the validator accepts. Only when validation returns no
 * notifications is a MailMessage built, sent through a newly created SmtpClient, and disposed. In
 * threaded mode the same work runs on a task, and failures are only logged.
 */
using System;
using System.Linq;
using System.Net;
using System.Net.Mail;
using System.Text;
using LorviNor.Helpers.Data;
using LorviNor.Helpers.Logger;
using System.Collections.Generic;
using LorviNor.Helpers.Validation;

namespace LorviNor.Helpers.Emails
{
    /// <summary>
    /// Plain holder for one outgoing message. Address fields are strings that may hold several
    /// addresses separated by semicolons.
    /// </summary>
    public class clsEmailData
    {
        public clsEmailData(string from
            , string to
            , string cc
            , string bcc
            , string replyTo
            , string subject
            , string body
            , eTextType bodyTextType
            , string[] attachments)
        {
            insertParams(from, to, cc, bcc, replyTo, subject, body, bodyTextType, attachments);
        }

        public clsEmailData(string from
            , string to
            , string cc
            , string bcc
            , string replyTo
            , string subject
            , string body
            , eTextType bodyTextType)
        {
            insertParams(from, to, cc, bcc, replyTo, subject, body, bodyTextType, null);
        }

        /// <summary>
        /// Leaves ReplyTo and Attachments null, and createMailMessage treats null as none for both.
        /// </summary>
        public clsEmailData(string from
            , string to
            , string cc
            , string bcc
            , string subject
            , string body
            , eTextType bodyTextType)
        {
            insertParams(from, to, cc, bcc, null, subject, body, bodyTextType, null);
        }

        public string From { get; set; }
        public string To { get; set; }
        public string Cc { get; set; }
        public string Bcc { get; set; }
        public string ReplyTo { get; set; }
        public string Subject { get; set; }
        public string Body { get; set; }
        public eTextType BodyTextType { get; set; }
        public string[] Attachments { get; set; }
        /// <summary>
        /// Defaults to Normal in every constructor through insertParams, so callers change it only
        /// by setting the property afterwards.
        /// </summary>
        public MailPriority Priority { get; set; }
        private void insertParams(string from
            , string to
            , string cc
            , string bcc
            , string replyTo
            , string subject
            , string body
            , eTextType bodyTextType
            , string[] attachments)
        {
            this.From = from;
            this.To = to;
            this.Cc = cc;
            this.Bcc = bcc;
            this.ReplyTo = replyTo;
            this.Subject = subject;
            this.Body = body;
            this.BodyTextType = bodyTextType;
            this.Attachments = attachments;
            this.Priority = MailPriority.Normal;
        }
    }

    public class clsMngInsBase_Email
    {
        public static string AddEmailDelimitterToStr(string outStr)
        {
            if (!String.IsNullOrWhiteSpace(outStr))
            {
                if (!outStr.EndsWith(";"))
                {
                    outStr = outStr + ";";
                }
            }
            return outStr;
        }

        public string SmtpServerName { get; private set; }

        public int SmtpPort { get; private set; }

        public bool EnableSsl { get; private set; }

        public string CredentialUserName { get; private set; }
        public string CredentialPassword { get; private set; }
        public string SystemFromEmailAddress { get; private set; }
        
        /// <summary>
        /// Builds a new client on every call from the stored settings. The caller owns and must
        /// dispose it, as sendEmail does with a using block.
        /// </summary>
        public SmtpClient CreateSmtpClient()
        {
            SmtpClient outSmtpClient = null;
            outSmtpClient = new SmtpClient(SmtpServerName);
            outSmtpClient.Port = SmtpPort;
            outSmtpClient.EnableSsl = EnableSsl;
            outSmtpClient.Credentials = new NetworkCredential(CredentialUserName, CredentialPassword);
            return outSmtpClient;
        }
        /// <summary>
        /// All settings are fixed here; the property setters are private, so an instance cannot be
        /// reconfigured later.
        /// </summary>
        public clsMngInsBase_Email(string prmSmtpServerName
            , int prmSmtpPort
            , bool prmEnableSsl
            , string prmCredentialUserName
            , string prmCredentialPassword
            , string prmSystemFromEmailAddress)
        {
            SmtpServerName = prmSmtpServerName;
            SmtpPort = prmSmtpPort;
            EnableSsl = prmEnableSsl;
            CredentialUserName = prmCredentialUserName;
            CredentialPassword = prmCredentialPassword;
            SystemFromEmailAddress = prmSystemFromEmailAddress;
        }

        public List<clsValidationNotification> SendMail(clsEmailData prmEmailData)
        {
            // Synchronous send with no logger, so exceptions from building or sending the message
            // reach the caller.
            return SendMail(prmEmailData, false, null);
        }

        /// <summary>
        /// Returns validation notifications. Exceptions are not caught in the synchronous path.
        /// </summary>
        public List<clsValidationNotification> SendMail(clsEmailData prmEmailData, bool prmSendFromAnotherThread, clsHelperMngBase_Log prmLogger)
        {
            var outValidationResults = new List<clsValidationNotification>();
            if (prmSendFromAnotherThread)
            {
                // The task is not awaited: this method goes on to return the list without waiting
                // for the send.
                System.Threading.Tasks.Task.Factory.StartNew(() =>
                {
                    try
                    {
                        outValidationResults = sendEmail(prmEmailData);
                        // Validation failures are turned into an exception so they take the same
                        // logging path as SMTP errors. Each entry is formatted as field name and
                        // message, followed by a line break.
                        if (outValidationResults.Count > 0)
                        {
                            var outExMes = "";
                            foreach (var curValidationResult in outValidationResults)
                            {
                                outExMes = outExMes + string.Format("'{0}': '{1}' '{2}'", curValidationResult.FieldName, curValidationResult.Message, Environment.NewLine);
                            }
                            throw new Exception(outExMes);
                        }
                    }
                    catch (Exception ex)
                    {
                        // Gathers context for the log entry. The credential password is not
                        // included, only the user name.
                        var outParams = new Dictionary<string, object>();
                        outParams.Add("prmEmailData", prmEmailData);
                        outParams.Add("prmSendFromAnotherThread", prmSendFromAnotherThread);
                        outParams.Add("_smtpServerName", SmtpServerName);
                        outParams.Add("_smtpPort", SmtpPort);
                        outParams.Add("_enableSsl", EnableSsl);
                        outParams.Add("_credentialUserName", CredentialUserName);
                        var outExMes = "";
                        foreach (var curParam in outParams)
                        {
                            outExMes = outExMes + string.Format("'{0}': '{1}' '{2}'", curParam.Key, curParam.Value, Environment.NewLine);
                        }
                        // Wraps the original exception as the inner one. Without a logger the
                        // failure is dropped silently.
                        Exception exToReport = new Exception(outExMes, ex);
                        if (prmLogger != null)
                        {
                            prmLogger.AddExceptionMessageToLog(exToReport, "");
                        }
                    }
                });
            }
            else
            {
                outValidationResults = sendEmail(prmEmailData);
            }
            return outValidationResults;
        }

        private List<clsValidationNotification> sendEmail(clsEmailData prmEmailData)
        {
            // Must run before createMailMessage because it replaces the address fields with their
            // filtered versions.
            var outValidationResult = validateMailData(prmEmailData);
            if (outValidationResult.Count == 0)
            {
                // Building the message sits outside the try, so its exceptions go straight to the
                // caller.
                var outMailMessage = createMailMessage(prmEmailData);
                try
                {
                    using (SmtpClient outSmtpClient = CreateSmtpClient())
                    {
                        outSmtpClient.Send(outMailMessage);
                    }
                }
                finally
                {
                    // Releases attachment file handles even when Send throws.
                    DisposeAttachments(outMailMessage);
                    outMailMessage.Dispose();
                }
            }
            return outValidationResult;
        }

        /// <summary>
        /// Requires From to be non-null and parseable by MailAddress, and throws if no recipient
        /// field is set.
        /// </summary>
        private MailMessage createMailMessage(clsEmailData prmEmailData)
        {
            MailMessage outMailMessage = new MailMessage();
            outMailMessage.From = new MailAddress(prmEmailData.From);
            if (!String.IsNullOrEmpty(prmEmailData.ReplyTo))
            {
                outMailMessage.ReplyTo = new MailAddress(prmEmailData.ReplyTo);
            }
            // Tests null or empty only, so a field holding just spaces passes this check.
            if (String.IsNullOrEmpty(prmEmailData.To) && String.IsNullOrEmpty(prmEmailData.Cc) && String.IsNullOrEmpty(prmEmailData.Bcc))
            {
                throw new Exception("no valid addresses at the To, Cc and Bcc fileds");
            }
            if (!String.IsNullOrEmpty(prmEmailData.To))
            {
                outMailMessage.To.Add(ReplaceEmailDlmtrToComma(prmEmailData.To));
            }
            if (!String.IsNullOrEmpty(prmEmailData.Cc))
            {
                outMailMessage.CC.Add(ReplaceEmailDlmtrToComma(prmEmailData.Cc));
            }
            if (!String.IsNullOrEmpty(prmEmailData.Bcc))
            {
                outMailMessage.Bcc.Add(ReplaceEmailDlmtrToComma(prmEmailData.Bcc));
            }
            outMailMessage.Subject = prmEmailData.Subject;
            outMailMessage.Body = prmEmailData.Body;
            // Subject and body are always sent as UTF-8 whatever their content.
            outMailMessage.BodyEncoding = System.Text.Encoding.UTF8;
            outMailMessage.SubjectEncoding = System.Text.Encoding.UTF8;
            outMailMessage.Priority = prmEmailData.Priority;

            // Any text type other than Html is sent as plain text.
            if (prmEmailData.BodyTextType == eTextType.Html)
            {
                outMailMessage.IsBodyHtml = true;
            }
            else
            {
                outMailMessage.IsBodyHtml = false;
            }
            if (prmEmailData.Attachments != null && prmEmailData.Attachments.Length > 0)
            {
                foreach (var curAttachment in prmEmailData.Attachments)
                {
                    // Each path is resolved to a full path before the file is opened, so a missing
                    // file throws here, before any send.
                    outMailMessage.Attachments.Add(new Attachment(clsHelperMngStat_Path.GetFullPath(curAttachment)));
                }
            }
            return outMailMessage;
        }

        /// <summary>
        /// Disposes each attachment, then the collection. It tolerates a null message or
        /// collection.
        /// </summary>
        private void DisposeAttachments(MailMessage mailMessage)
        {
            if (mailMessage == null || mailMessage.Attachments == null)
            {
                return;
            }
            foreach (var attachment in mailMessage.Attachments)
            {
                attachment.Dispose();
            }
            mailMessage.Attachments.Dispose();
        }

        /// <summary>
        /// Empty fields are skipped, so their values are left exactly as they were.
        /// </summary>
        private List<clsValidationNotification> validateMailData(clsEmailData prmEmailData)
        {
            var outList = new List<clsValidationNotification>();
            if (!String.IsNullOrEmpty(prmEmailData.To))
            {
                prmEmailData.To = checkMailAddresses("To", prmEmailData.To, ref outList);
            }
            if (!String.IsNullOrEmpty(prmEmailData.Cc))
            {
                prmEmailData.Cc = checkMailAddresses("Cc", prmEmailData.Cc, ref outList);
            }
            if (!String.IsNullOrEmpty(prmEmailData.Bcc))
            {
                prmEmailData.Bcc = checkMailAddresses("Bcc", prmEmailData.Bcc, ref outList);
            }
            return outList;
        }

        /// <summary>
        /// The list is passed by ref because the validator receives it by ref and may append
        /// notifications for rejected addresses.
        /// </summary>
        private string checkMailAddresses(string prmAddressTypeName, string prmEMailAddresses, ref List<clsValidationNotification> refLstValidateNotification)
        {
            var outValidEmails = new List<string>();
            string[] toAdressesArr = prmEMailAddresses.Split(';');
            foreach (var curAddress in toAdressesArr)
            {
                if (!string.IsNullOrWhiteSpace(curAddress))
                {
                    var validationErrorMSg = string.Format("'{0}' is invalid emaill address", curAddress);
                    if (clsHelperMngStat_Validations.ValidateEmail(prmAddressTypeName, curAddress.Trim(), true, validationErrorMSg, ref refLstValidateNotification))
                    {
                        outValidEmails.Add(curAddress.Trim());
                    }
                }
            }
            // Returns an empty string if no address was accepted.
            return String.Join(";", outValidEmails);
        }

        /// <summary>
        /// Null and empty input are returned as is, so callers can pass optional fields straight
        /// through.
        /// </summary>
        public static string ReplaceSemicommaToComma(string inputStr)
        {
            if (!String.IsNullOrEmpty(inputStr))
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
            if (!String.IsNullOrEmpty(inputStr))
            {
                string[] strArray = inputStr.Split(' ');
                StringBuilder builder = new StringBuilder();
                foreach (string value in strArray)
                {
                    // Pieces made only of other whitespace, such as tabs, are also dropped.
                    if (!String.IsNullOrEmpty(value.Trim()))
                    {
                        builder.Append(value);
                    }
                }
                return builder.ToString();
            }
            else
            {
                return inputStr;
            }
        }

        public static string ReplaceEmailDlmtrToComma(string inputStr)
        {
            return ReplaceSpaceToComma(ReplaceSemicommaToComma(inputStr));
        }
    }
}
