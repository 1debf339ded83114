using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DalraZo.Contract;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Helpers.Logger;
using DalraZo.Helpers;
using DalraZo.Helpers.MultiLnaguages;
using DalraZo.Helpers.Validation;

namespace DalraZo.WebAppBL.VelvonoUsers.ManageUsers
{
    /// <summary>
    /// The user engine of the web site (clsMngIns_WebDB_WebAppBL hands its users, accounts and e-mails to it):
    /// the users and their invitations live in the WebSecurity schema, reached through clsGlobals.CreateADOContext.
    /// </summary>
    public partial class clsMngIns_Users
    {
        private readonly clsHelperMngBase_Log logManagerObj;
        private readonly clsMngIns_Email emailManagerObj;

        public clsMngIns_Users(clsUserManagementSettings prmSettings, clsHelperMngBase_Log prmLogManagerObj, clsHelperMngIng_MultiLanguage prmMultiLanguageManagerObj)
        {
            clsGlobals.Init(prmSettings);
            logManagerObj = prmLogManagerObj;
            emailManagerObj = new clsMngIns_Email(prmSettings.SmtpServerName, prmSettings.SmtpPort, prmSettings.EnableSSL,
                prmSettings.CredentialUserName, prmSettings.CredentialPassword, prmSettings.SystemFromEmailAddress)
            {
                LogManagerObj = prmLogManagerObj,
                MultiLanguageManagerObj = prmMultiLanguageManagerObj
            };
        }

        /// <summary>The user of that e-mail (or user name) and password, with the invitations that wait for him; no user when they don't match.</summary>
        public clsLoginObj Login(string prmUserName, string prmPassword)
        {
            var retObj = new clsLoginObj();
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                var dt = adoContext.ExecuteSpDataTable("[WebSecurity].[ValidateUserLogin]", new Dictionary<string, object>
                {
                    { "@prmUserEmail", prmUserName },
                    { "@prmUserPassword", prmPassword },
                });
                if (dt.Rows.Count > 0)
                {
                    retObj.UserObj = clsHelper_Reflection.CopyPropertiesFromDataRow<Users>(dt.Rows[0]);
                    retObj.LstPendingInvitations = GetUserPendingInvitations(retObj.UserObj.Email);
                }
            }
            return retObj;
        }

        public clsCreateUserReponseObj CreateWebUser(string prmUserName, string prmUserEmail, string prmPassword)
        {
            var retObj = new clsCreateUserReponseObj();
            if (GetUserByEmail(prmUserEmail) != null)
            {
                retObj.CreateUserResponseType = eCreateUserResponseType.UserExists;
                return retObj;
            }
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                adoContext.ExecuteSp("[WebSecurity].[CreateUser]", new Dictionary<string, object>
                {
                    { "@prmUserName", prmUserName },
                    { "@prmUserEmail", prmUserEmail },
                    { "@prmUserPassword", prmPassword },
                });
            }
            retObj.CreateUserResponseType = eCreateUserResponseType.Created;
            retObj.CreateUserResponseMessage = SendEmail(eMailType.SendUserCreated, new Dictionary<string, string> { { "[UserName]", prmUserName } }, prmUserEmail);
            return retObj;
        }

        public Users GetUserByEmail(string prmUserEmail)
        {
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                var dt = adoContext.ExecuteSpDataTable("[WebSecurity].[GetUserByEmail]", new Dictionary<string, object> { { "@prmUserEmail", prmUserEmail } });
                return dt.Rows.Count > 0 ? clsHelper_Reflection.CopyPropertiesFromDataRow<Users>(dt.Rows[0]) : null;
            }
        }

        public List<tb_PendingInvitations> GetUserPendingInvitations(string prmUserEmail)
        {
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                var dt = adoContext.ExecuteSpDataTable("[WebSecurity].[GetUserPendingInvitations]", new Dictionary<string, object> { { "@prmUserEmail", prmUserEmail } });
                return dt.Rows.Cast<DataRow>().Select(row => clsHelper_Reflection.CopyPropertiesFromDataRow<tb_PendingInvitations>(row)).ToList();
            }
        }

        /// <summary>A new account of the owner, who becomes its admin and is mailed; AccountExists when he has one of that name.</summary>
        public clsCreateAccountReponseObj CreateAccount(int prmOwnerUserID, string prmAccountName, string prmAccountPassword)
        {
            var retObj = new clsCreateAccountReponseObj() { CreateAccountResponseType = eCreateAccountResponseType.AccountExists };
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                var dt = adoContext.ExecuteSpDataTable("[WebSecurity].[CreateAccount]", new Dictionary<string, object>
                {
                    { "@prmOwnerUserID", prmOwnerUserID },
                    { "@prmAccountName", prmAccountName },
                    { "@prmAccountPassword", prmAccountPassword },
                });
                if (dt.Rows.Count > 0)
                {
                    retObj.CreatedAccountID = Convert.ToInt32(dt.Rows[0][0]);
                    retObj.CreateAccountResponseType = eCreateAccountResponseType.Created;
                    var ownerObj = GetAccountActiveUsers(retObj.CreatedAccountID).First();
                    retObj.CreateAccountResponseMessage = SendEmail(eMailType.SendAccountCreated, new Dictionary<string, string>
                    {
                        { "[UserName]", ownerObj.DisplayName ?? ownerObj.Username },
                        { "[AccountName]", prmAccountName },
                    }, ownerObj.Email);
                }
            }
            return retObj;
        }

        public List<clsAccountActiveUser> GetAccountActiveUsers(int prmAccountID)
        {
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                var dt = adoContext.ExecuteSpDataTable("[WebSecurity].[GetAccountActiveUsers]", new Dictionary<string, object> { { "@prmAccountID", prmAccountID } });
                return dt.Rows.Cast<DataRow>().Select(row => clsHelper_Reflection.CopyPropertiesFromDataRow<clsAccountActiveUser>(row)).ToList();
            }
        }

        public List<clsAccountInvitedUser> GetAccountInvitedUsers(int prmAccountID)
        {
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                var dt = adoContext.ExecuteSpDataTable("[WebSecurity].[GetAccountInvitedUsers]", new Dictionary<string, object> { { "@prmAccountID", prmAccountID } });
                return dt.Rows.Cast<DataRow>().Select(row => clsHelper_Reflection.CopyPropertiesFromDataRow<clsAccountInvitedUser>(row)).ToList();
            }
        }

        /// <summary>
        /// The admin's changes to the account's invitations: an added one is stored and mailed (to a user, or to an address
        /// that has no user yet), an updated one gets its access type, a deleted one is taken back.
        /// </summary>
        public List<clsValidationNotification> SaveAccountInvitedUsers(List<clsAccountInvitedUser> prmLstAccountUsers, int prmAccountID, int prmInviterUserID)
        {
            var lstErrors = new List<clsValidationNotification>();
            var inviterObj = GetAccountActiveUsers(prmAccountID).FirstOrDefault(user => user.ID == prmInviterUserID);
            if (inviterObj == null)
            {
                lstErrors.Add(new clsValidationNotification() { FieldName = "AccountID", Message = "AP_User_Accounts_Not_Authorized" });
                return lstErrors;
            }
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                foreach (var invitedUser in prmLstAccountUsers)
                {
                    if (invitedUser.IsAdded && !invitedUser.IsDeleted)
                    {
                        if (!clsHelperMngStat_Validations.ValidateEmail("UserEmailAddress", invitedUser.UserEmailAddress, false, "AP_Sign_Up_Invalid_Email_Address", ref lstErrors))
                        {
                            continue;
                        }
                        adoContext.ExecuteSp("[WebSecurity].[AddPendingInvitation]", new Dictionary<string, object>
                        {
                            { "@prmAccountID", prmAccountID },
                            { "@prmCreatedUserID", prmInviterUserID },
                            { "@prmUserEmailAddress", invitedUser.UserEmailAddress },
                            { "@prmAccessTypeID", invitedUser.AccessTypeID },
                            { "@prmUserDisplayName", invitedUser.UserDisplayName },
                            { "@prmComments", invitedUser.Comments },
                        });
                        var error = SendEmail(GetUserByEmail(invitedUser.UserEmailAddress) != null ? eMailType.SendUserInvitation : eMailType.SendNonUserInvitation,
                            new Dictionary<string, string>
                            {
                                { "[InviterUserName]", inviterObj.DisplayName ?? inviterObj.Username },
                                { "[AccountName]", inviterObj.AccountDisplayName },
                                { "[UserName]", invitedUser.UserDisplayName ?? invitedUser.UserEmailAddress },
                            }, invitedUser.UserEmailAddress);
                        if (error != null)
                        {
                            lstErrors.Add(new clsValidationNotification() { FieldName = "UserEmailAddress", Message = error });
                        }
                    }
                    else if (!invitedUser.IsAdded && (invitedUser.IsUpdated || invitedUser.IsDeleted))
                    {
                        adoContext.ExecuteSp("[WebSecurity].[UpdatePendingInvitation]", new Dictionary<string, object>
                        {
                            { "@prmID", invitedUser.ID },
                            { "@prmAccountID", prmAccountID },
                            { "@prmAccessTypeID", invitedUser.AccessTypeID },
                            { "@prmIsActive", !invitedUser.IsDeleted },
                        });
                    }
                }
            }
            return lstErrors;
        }

        /// <summary>The session user's answers to his invitations: an accepted one joins him to the account with the invitation's access type.</summary>
        public void SavePendingInvitations(List<tb_PendingInvitations> prmLstPendingInvitations, int prmSessionUserID)
        {
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                foreach (var invitation in prmLstPendingInvitations.Where(item => item.ActivationResponseType != eActivationResponseType.Ignore))
                {
                    adoContext.ExecuteSp("[WebSecurity].[AnswerPendingInvitation]", new Dictionary<string, object>
                    {
                        { "@prmID", invitation.ID },
                        { "@prmUserID", prmSessionUserID },
                        { "@prmActivationResponseTypeID", invitation.ActivationResponseTypeID },
                    });
                }
            }
            RefreshAllUserAccountsCache();
        }

        /// <summary>Mails the user of that address a link to the reset-password page that carries a new token.</summary>
        public List<clsValidationNotification> ForgotPassword(string prmEmail, string prmResetPasswordURL)
        {
            var lstErrors = new List<clsValidationNotification>();
            if (!clsHelperMngStat_Validations.ValidateMandatoryString("EmailAddress", prmEmail, "AP_Sign_Up_Email_Address_Mandatory", ref lstErrors)
                || !clsHelperMngStat_Validations.ValidateEmail("EmailAddress", prmEmail, false, "AP_Sign_Up_Invalid_Email_Address", ref lstErrors))
            {
                return lstErrors;
            }
            var userObj = GetUserByEmail(prmEmail);
            if (userObj == null)
            {
                lstErrors.Add(new clsValidationNotification() { FieldName = "EmailAddress", Message = "AP_Forgot_Password_Email_Not_Exists" });
                return lstErrors;
            }
            string token;
            using (var adoContext = clsGlobals.CreateADOContext())
            {
                token = adoContext.ExecuteSpDataTable("[WebSecurity].[CreateResetPasswordToken]", new Dictionary<string, object> { { "@prmUserID", userObj.ID } }).Rows[0][0].ToString();
            }
            var error = SendEmail(eMailType.SendResetPassword, new Dictionary<string, string>
            {
                { "[UserName]", string.IsNullOrWhiteSpace(userObj.DisplayName) ? userObj.Username : userObj.DisplayName },
                { "[ResetPasswordURL]", prmResetPasswordURL + (prmResetPasswordURL.Contains("?") ? "&" : "?") + "token=" + token },
            }, userObj.Email, false);
            if (error != null)
            {
                lstErrors.Add(new clsValidationNotification() { FieldName = "EmailAddress", Message = error });
            }
            return lstErrors;
        }

        /// <summary>Sets the new password of the user whose reset-password token this is.</summary>
        public List<clsValidationNotification> ResetPassword(string prmNewPassword, string prmNewPasswordConfirm, string prmToken)
        {
            var lstErrors = new List<clsValidationNotification>();
            if (clsHelperMngStat_Validations.ValidateMandatoryString("Password", prmNewPassword, "AP_ChangeUserPassword_New_Password_Mandatory", ref lstErrors)
                && prmNewPassword.Length < clsMngStat_AppSettings.MinimumPasswordLength)
            {
                lstErrors.Add(new clsValidationNotification() { FieldName = "Password", Message = "AP_ChangeUserPassword_Invalid_Password_Length" });
            }
            if (prmNewPassword != prmNewPasswordConfirm)
            {
                lstErrors.Add(new clsValidationNotification() { FieldName = "ConfirmPassword", Message = "AP_ChangeUserPassword_Invalid_Confirm_Password" });
            }
            if (lstErrors.Count == 0)
            {
                using (var adoContext = clsGlobals.CreateADOContext())
                {
                    var dt = adoContext.ExecuteSpDataTable("[WebSecurity].[ResetPassword]", new Dictionary<string, object>
                    {
                        { "@prmToken", prmToken ?? string.Empty },
                        { "@prmNewPassword", prmNewPassword },
                    });
                    if (dt.Rows.Count == 0)
                    {
                        lstErrors.Add(new clsValidationNotification() { FieldName = "Token", Message = "AP_Reset_Password_Invalid_Token" });
                    }
                }
            }
            return lstErrors;
        }

        /// <summary>Sends one of the system's e-mails; returns the error, or null when it was sent (or handed to a thread).</summary>
        public string SendEmail(eMailType prmMailType, Dictionary<string, string> prmDicParams, string prmTo, bool prmSendFromNewThread = true)
        {
            try
            {
                emailManagerObj.SendMail(prmMailType, prmDicParams, prmTo, prmSendFromNewThread);
                return null;
            }
            catch (Exception ex)
            {
                if (logManagerObj != null)
                {
                    logManagerObj.AddExceptionMessageToLog(ex, "clsMngIns_Users.SendEmail");
                }
                return ex.Message;
            }
        }
    }
}
