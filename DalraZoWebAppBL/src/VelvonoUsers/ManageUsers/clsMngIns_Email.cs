/*
 * Builds and sends templated HTML emails for account, invitation and alarm events. SendMail picks
 * a language from the "LANGUAGE" parameter, or English if there is none, and loads that language's
 * key table through MultiLanguageManagerObj. It then chooses a template file and subject by mail
 * type, localising the subject and filling its bracketed tokens. Next it reads the template
 * through getHtmlBody, swaps {{KEY}} markers for translated text and replaces each parameter key
 * with its HTML-encoded value. Finally it hands the message to the base class's SendMail along
 * with LogManagerObj. MultiLanguageManagerObj must be assigned before SendMail is called.
 */
using System;
using System.IO;
using System.Net;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using DalraZo.Helpers;
using DalraZo.Helpers.Logger;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Helpers.Emails;
using DalraZo.Helpers.MultiLnaguages;

namespace DalraZo.WebAppBL.VelvonoUsers.ManageUsers
{
    public class clsMngIns_Email : clsMngInsBase_Email
    {
        #region Properties
        private const string DATE_FORMAT = "dd/MM/yyyy";

        /// <summary>
        /// Matches double-brace markers such as "{{AP_Title}}". The captured group is not used,
        /// because the replacement trims the braces from the whole match instead.
        /// </summary>
        private Regex regLanguageKeys = new Regex(@"\{\{([^\}\}]+)\}\}", RegexOptions.IgnoreCase);

        /// <summary>
        /// Passed unchanged to the base SendMail; the caller sets it.
        /// </summary>
        public clsHelperMngBase_Log LogManagerObj { get; set; }

        public clsHelperMngIng_MultiLanguage MultiLanguageManagerObj { get; set; }

        #endregion

        #region CTOR

        /// <summary>
        /// Only forwards the SMTP settings to the base class; no other state is set here.
        /// </summary>
        public clsMngIns_Email(string prmSmtpServerName, int prmSmtpPort, bool prmEnableSSL, string prmCredentialUserName,  string prmCredentialPassword, string prmSystemFromEmailAddress) : 
            base(prmSmtpServerName, prmSmtpPort, prmEnableSSL, prmCredentialUserName, prmCredentialPassword, prmSystemFromEmailAddress)
        {
        }
        #endregion

        #region html body

        /// <summary>
        /// Reads the whole template as text from the HtmlEmailsTemplates folder under the host
        /// path. For example, host "D:\site" and "ResetPassword.htm" give
        /// "D:\site\HtmlEmailsTemplates\ResetPassword.htm". File errors propagate to the caller.
        /// </summary>
        private string getHtmlBody(string templateFilename)
        {
            var hostPath = clsHelperMngStat_Path.HostPath;

            if (string.IsNullOrEmpty(hostPath))
            {
                // Used only when the host path is null or empty.
                hostPath = @"C:\Projects\VelvonoUsers\VelvonoUsers\VelvonoUsers\BL";
            }
            return File.ReadAllText(string.Format(@"{0}\{1}\{2}", hostPath, "HtmlEmailsTemplates", templateFilename));
        }
        #endregion

        /// <summary>
        /// Send mail
        /// </summary>
        /// <param name="prmDicParams">Must contain all the tags from the HTML for replace</param>
        public void SendMail(eMailType prmMailType, Dictionary<string, string> prmDicParams, string prmTo, bool prmSendFromNewThread = true)
        {
            var selectedLanguage = "ENGLISH";
            Dictionary<string, string> dicSelectedLanguageKeys = null;
            if ((prmDicParams != null) && prmDicParams.ContainsKey("LANGUAGE"))
            {
                selectedLanguage = prmDicParams["LANGUAGE"];
            }
            // Runs even when no language was given, so English keys are loaded in that case. The
            // table may come back null, and every lookup below checks for that.
            dicSelectedLanguageKeys = MultiLanguageManagerObj.GetAllLanguageValues(selectedLanguage);

            var htmlEmailTemplateFilename = "";
            var subject = "";
            // Each case sets a template file and an English fallback subject. It then overrides
            // the subject with the language table's entry when that entry exists.
            switch (prmMailType)
            {
                case eMailType.SendUserInvitation:
                case eMailType.SendNonUserInvitation:

                    if (prmMailType == eMailType.SendUserInvitation)
                    {
                        htmlEmailTemplateFilename = "UserInvitation.htm";
                    }
                    else
                    {
                        htmlEmailTemplateFilename = "NonUserInvitation.htm";
                    }
                    subject = "You have been invited by [InviterUserName] to Velvono Net Web";


                    if (dicSelectedLanguageKeys!=null && dicSelectedLanguageKeys.ContainsKey("AP_Mail_Subject_Invitation"))
                    {   
                        subject = dicSelectedLanguageKeys["AP_Mail_Subject_Invitation"];
                    }

                    // The token is replaced after localising, so a translated subject must carry
                    // the same "[InviterUserName]" token to receive the name.
                    if ((prmDicParams!=null) &&  prmDicParams.ContainsKey("[InviterUserName]"))
                    {
                        subject = subject.Replace("[InviterUserName]", prmDicParams["[InviterUserName]"]);
                    }

                    break;

                case eMailType.SendResetPassword:

                    htmlEmailTemplateFilename = "ResetPassword.htm";
                    subject = "Reset Password";

                    if (dicSelectedLanguageKeys != null && dicSelectedLanguageKeys.ContainsKey("AP_Mail_Subject_ResetPassword"))
                    {
                        subject = dicSelectedLanguageKeys["AP_Mail_Subject_ResetPassword"];
                    }

                    break;
                case eMailType.SendAccountCreated:
                    htmlEmailTemplateFilename = "CreateAccount.htm";
                    subject = "Account Created";

                    if (dicSelectedLanguageKeys != null && dicSelectedLanguageKeys.ContainsKey("AP_Mail_Subject_CreateAccount"))
                    {
                        subject = dicSelectedLanguageKeys["AP_Mail_Subject_CreateAccount"];
                    }

                    break;
                case eMailType.SendUserCreated:
                    htmlEmailTemplateFilename = "CreateUser.htm";
                    subject = "User Created";

                    if (dicSelectedLanguageKeys != null && dicSelectedLanguageKeys.ContainsKey("AP_Mail_Subject_CreateUser"))
                    {
                        subject = dicSelectedLanguageKeys["AP_Mail_Subject_CreateUser"];
                    }
                    break;

                case eMailType.SendCommboxAlarmEmail:
                    htmlEmailTemplateFilename = "CommboxAlarms.htm";
                    subject = "Alarms From Your Farm [GatewayName]";

                    if (dicSelectedLanguageKeys != null && dicSelectedLanguageKeys.ContainsKey("AP_Mail_Subject_CommboxAlarm"))
                    {
                        subject = dicSelectedLanguageKeys["AP_Mail_Subject_CommboxAlarm"];
                    }


                    // As with invitations, the gateway name is filled in after the subject has
                    // been localised.
                    if (prmDicParams != null && prmDicParams.ContainsKey("[GatewayName]"))
                    {
                        subject = subject.Replace("[GatewayName]", prmDicParams["[GatewayName]"]);
                    }

                    break;

                // Other mail types leave both the filename and the subject empty.
                default:
                    break;
            }
            
            var body = getHtmlBody(htmlEmailTemplateFilename);

            // With "{{AP_Hello}}" in the template and a table mapping AP_Hello to "Hello", the
            // marker becomes "Hello". An unknown key is left as its bare name with the braces
            // removed.
            body = regLanguageKeys.Replace(body, (match => {

                var value = match.Value.TrimStart(new char[] { '{' }).TrimEnd(new char[] { '}' });

                if (dicSelectedLanguageKeys != null && dicSelectedLanguageKeys.ContainsKey(value))
                {
                    value = dicSelectedLanguageKeys[value];
                }
                return value;
            }));

            // Runs after the language pass, so tokens such as "[InviterUserName]" inside
            // translated text are also filled. Values are HTML-encoded, so "A&B" becomes
            // "A&amp;B"; the subject replacements above are not encoded.
            if (prmDicParams != null)
            {
                foreach (var key in prmDicParams.Keys)
                {
                    body = body.Replace(key, WebUtility.HtmlEncode(prmDicParams[key]));
                }
            }


            // No CC is sent. The BCC and the sender address both come from the global app
            // settings.
            string cc = null;
            string bcc = clsGlobals.appSettingsObj.AdminBCC;

            var dr = new clsEmailData(clsGlobals.appSettingsObj.SystemFromEmailAddress, prmTo, cc, bcc, subject, body, eTextType.Html);
            // prmSendFromNewThread is passed straight to the base sender, which decides whether
            // sending happens on a new thread.
            base.SendMail(dr, prmSendFromNewThread, LogManagerObj);
        }
    }
}
