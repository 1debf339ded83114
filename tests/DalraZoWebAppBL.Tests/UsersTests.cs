using System;
using System.Text.RegularExpressions;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Helpers.MultiLnaguages;
using DalraZo.WebAppBL.VelvonoUsers.ManageUsers;
using Xunit;

namespace DalraZoWebAppBL.Tests
{
    [Collection("PostgreSQL")]
    public class UsersTests
    {
        private readonly PostgreSqlFixture _db;

        public UsersTests(PostgreSqlFixture prmDb)
        {
            _db = prmDb;
        }

        private clsMngIns_Users createUsersManager(int prmSmtpPort)
        {
            return new clsMngIns_Users(new clsUserManagementSettings
            {
                ConnectionString = _db.ConnectionString,
                SmtpServerName = "127.0.0.1",
                SmtpPort = prmSmtpPort,
                SystemFromEmailAddress = "farm@127.0.0.1",
            }, null, new clsHelperMngIng_MultiLanguage(SmtpListener.WriteLanguageFile(), "ENGLISH"));
        }

        [Fact]
        public void ACreatedUserIsMailedAndLogsIn()
        {
            int port;
            var received = SmtpListener.ReceiveOneMail(out port);
            var users = createUsersManager(port);
            var email = Guid.NewGuid().ToString("N") + "@farm.test";

            var response = users.CreateWebUser("Dana", email, "Secret-1");

            Assert.Equal(eCreateUserResponseType.Created, response.CreateUserResponseType);
            Assert.True(received.Wait(10000));
            Assert.Contains("RCPT TO:<" + email + ">", received.Result);
            Assert.Contains("Subject: User Created", received.Result);
            Assert.Contains("Hello Dana,", received.Result);
            var login = users.Login(email, "Secret-1");
            Assert.Equal(email, login.UserObj.Email);
            Assert.Equal("Dana", login.UserObj.Username);
            Assert.Equal("1", login.UserObj.IsActive);
            Assert.Equal(login.UserObj.ID, users.Login("Dana", "Secret-1").UserObj.ID);
            Assert.Empty(login.LstPendingInvitations);
        }

        [Fact]
        public void ALoginWithAWrongPasswordOrUnknownUserFindsNoUser()
        {
            var users = createUsersManager(1);
            var email = Guid.NewGuid().ToString("N") + "@farm.test";
            users.CreateWebUser("Eli", email, "Secret-2");

            Assert.Null(users.Login(email, "secret-2").UserObj);
            Assert.Null(users.Login("nobody@farm.test", "Secret-2").UserObj);
        }

        [Fact]
        public void ASecondUserWithTheSameEmailIsRefused()
        {
            var users = createUsersManager(1);
            var email = Guid.NewGuid().ToString("N") + "@farm.test";
            users.CreateWebUser("Gal", email, "Secret-3");

            var response = users.CreateWebUser("Other", email.ToUpperInvariant(), "Secret-4");

            Assert.Equal(eCreateUserResponseType.UserExists, response.CreateUserResponseType);
            Assert.Null(users.Login(email, "Secret-4").UserObj);
        }

        [Fact]
        public void AForgottenPasswordIsResetOnceByTheMailedLink()
        {
            var users = createUsersManager(1);
            var email = Guid.NewGuid().ToString("N") + "@farm.test";
            users.CreateWebUser("Noa", email, "Secret-5");
            int port;
            var received = SmtpListener.ReceiveOneMail(out port);

            Assert.Empty(createUsersManager(port).ForgotPassword(email, "http://127.0.0.1/ResetPassword.html"));

            Assert.True(received.Wait(10000));
            Assert.Contains("Subject: Reset Password", received.Result);
            var token = Regex.Match(received.Result, @"ResetPassword\.html\?token=(\w+)").Groups[1].Value;
            Assert.Equal("ConfirmPassword", Assert.Single(users.ResetPassword("Secret-6", "Secret-7", token)).FieldName);
            Assert.Empty(users.ResetPassword("Secret-6", "Secret-6", token));
            Assert.NotNull(users.Login(email, "Secret-6").UserObj);
            Assert.Null(users.Login(email, "Secret-5").UserObj);
            Assert.Equal("AP_Reset_Password_Invalid_Token", Assert.Single(users.ResetPassword("Secret-8", "Secret-8", token)).Message);
        }

        [Fact]
        public void AForgottenPasswordOfAnUnknownOrWrongAddressIsRefused()
        {
            var users = createUsersManager(1);

            Assert.Equal("AP_Forgot_Password_Email_Not_Exists", Assert.Single(users.ForgotPassword("nobody@farm.test", "http://127.0.0.1/r")).Message);
            Assert.Equal("AP_Sign_Up_Invalid_Email_Address", Assert.Single(users.ForgotPassword("not an address", "http://127.0.0.1/r")).Message);
        }
    }
}
