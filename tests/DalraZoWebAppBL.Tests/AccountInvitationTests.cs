using System;
using System.Collections.Generic;
using System.Linq;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Helpers.MultiLnaguages;
using DalraZo.WebAppBL.VelvonoUsers.ManageUsers;
using Xunit;

namespace DalraZoWebAppBL.Tests
{
    [Collection("PostgreSQL")]
    public class AccountInvitationTests
    {
        private readonly PostgreSqlFixture _db;

        public AccountInvitationTests(PostgreSqlFixture prmDb)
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

        private static string createUser(clsMngIns_Users prmUsers, string prmName)
        {
            var email = Guid.NewGuid().ToString("N") + "@farm.test";
            prmUsers.CreateWebUser(prmName, email, "Secret-1");
            return email;
        }

        [Fact]
        public void AnInvitedUserIsMailedAndJoinsTheAccountWhenHeAccepts()
        {
            var users = createUsersManager(1);
            var ownerEmail = createUser(users, "Owner");
            var guestEmail = createUser(users, "Guest");
            var ownerID = users.Login(ownerEmail, "Secret-1").UserObj.ID;
            var accountID = users.CreateAccount(ownerID, "Broilers", "pw").CreatedAccountID;
            int port;
            var received = SmtpListener.ReceiveOneMail(out port);

            Assert.Empty(createUsersManager(port).SaveAccountInvitedUsers(new List<clsAccountInvitedUser>
            {
                new clsAccountInvitedUser { IsAdded = true, UserEmailAddress = guestEmail, AccessTypeID = (int)eAccessType.ReadOnly, UserDisplayName = "Guest" },
            }, accountID, ownerID));

            Assert.True(received.Wait(10000));
            Assert.Contains("RCPT TO:<" + guestEmail + ">", received.Result);
            Assert.Contains("Subject: You have been invited by Owner to Velvono Net Web", received.Result);
            Assert.Contains("to the account Broilers", received.Result);
            var login = users.Login(guestEmail, "Secret-1");
            var invitation = Assert.Single(login.LstPendingInvitations);
            Assert.Equal("Broilers", invitation.AccountName);
            invitation.ActivationResponseTypeID = (int)eActivationResponseType.Accept;
            users.SavePendingInvitations(login.LstPendingInvitations, login.UserObj.ID);

            Assert.Empty(users.GetAccountInvitedUsers(accountID));
            var guest = users.GetAccountActiveUsers(accountID).Single(user => user.ID == login.UserObj.ID);
            Assert.Equal((int)eAccessType.ReadOnly, guest.AccessTypeID);
            Assert.Empty(users.Login(guestEmail, "Secret-1").LstPendingInvitations);
        }

        [Fact]
        public void ARejectedInvitationJoinsNoOneAndOnlyAMemberMayInvite()
        {
            var users = createUsersManager(1);
            var ownerEmail = createUser(users, "Owner2");
            var guestEmail = createUser(users, "Guest2");
            var ownerID = users.Login(ownerEmail, "Secret-1").UserObj.ID;
            var guestID = users.Login(guestEmail, "Secret-1").UserObj.ID;
            var accountID = users.CreateAccount(ownerID, "Layers", "pw").CreatedAccountID;
            var invite = new List<clsAccountInvitedUser> { new clsAccountInvitedUser { IsAdded = true, UserEmailAddress = guestEmail, AccessTypeID = 2 } };

            Assert.Equal(eCreateAccountResponseType.AccountExists, users.CreateAccount(ownerID, "layers", "pw").CreateAccountResponseType);
            Assert.Single(users.SaveAccountInvitedUsers(invite, accountID, guestID));
            Assert.Empty(users.SaveAccountInvitedUsers(invite, accountID, ownerID));
            var invitations = users.GetUserPendingInvitations(guestEmail);
            invitations.Single().ActivationResponseTypeID = (int)eActivationResponseType.Reject;
            users.SavePendingInvitations(invitations, guestID);

            Assert.Empty(users.GetAccountInvitedUsers(accountID));
            Assert.Equal(new[] { ownerID }, users.GetAccountActiveUsers(accountID).Select(user => user.ID));
        }
    }
}
