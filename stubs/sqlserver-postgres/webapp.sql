-- Stands in for the SQL Server database of the DalraZo central web site's business layer (DalraZoWebAppBL), in PostgreSQL 15:
-- the users of schema WebSecurity and the gateways' records of schema VelvonoWeb, with the procedures that DalraZoWebAppBL calls
-- (as functions with named arguments, see schema.sql). Load it after schema.sql; run again at will.
-- Columns are unquoted (lower case): the code names some of them in plain SQL text; a DataTable finds them by any case.

CREATE SCHEMA IF NOT EXISTS WebSecurity;

-- The web users; a password is kept as the SHA-256 of its salt and text.
DROP TABLE IF EXISTS WebSecurity.Users CASCADE;
CREATE TABLE WebSecurity.Users (
    ID serial PRIMARY KEY,
    FirstName varchar(100),
    LastName varchar(100),
    Email varchar(200) NOT NULL UNIQUE,
    Username varchar(100) NOT NULL,
    PasswordSalt varchar(32) NOT NULL,
    PasswordHash varchar(64) NOT NULL,
    IsActive varchar(1) NOT NULL DEFAULT '1',
    RegisteredDate timestamp NOT NULL DEFAULT now(),
    AcceptedLicence boolean NOT NULL DEFAULT false,
    AcceptedLicenceDT timestamp,
    DisplayName varchar(100),
    PhoneNumber varchar(50),
    LastLoginDT timestamp,
    NativeAppLastLoginDT timestamp
);

CREATE OR REPLACE FUNCTION WebSecurity.HashPassword(prmSalt varchar, prmPassword varchar) RETURNS varchar
LANGUAGE sql IMMUTABLE AS $$ SELECT encode(sha256(convert_to(prmSalt || prmPassword, 'UTF8')), 'hex'); $$;

-- [WebSecurity].[CreateUser]: a new active user (the user engine checks first that the e-mail is free); returns its ID.
CREATE OR REPLACE FUNCTION WebSecurity.CreateUser(prmUserName varchar, prmUserEmail varchar, prmUserPassword varchar)
RETURNS TABLE (ID int) LANGUAGE sql AS $$
    WITH s AS (SELECT md5(random()::text) AS salt)
    INSERT INTO WebSecurity.Users (Email, Username, DisplayName, PasswordSalt, PasswordHash)
    SELECT prmUserEmail, prmUserName, prmUserName, s.salt, WebSecurity.HashPassword(s.salt, prmUserPassword) FROM s
    RETURNING Users.ID;
$$;

-- The user's columns that callers read (Users, clsHelper_Reflection.CopyPropertiesFromDataRow), the password aside.
CREATE OR REPLACE VIEW WebSecurity.vw_Users AS
    SELECT ID, FirstName, LastName, Email, Username, IsActive, RegisteredDate, AcceptedLicence, AcceptedLicenceDT,
           DisplayName, PhoneNumber, NativeAppLastLoginDT FROM WebSecurity.Users;

-- [WebSecurity].[ValidateUserLogin]: the active user of that e-mail (or user name) and password; no row when they don't match.
CREATE OR REPLACE FUNCTION WebSecurity.ValidateUserLogin(prmUserEmail varchar, prmUserPassword varchar)
RETURNS SETOF WebSecurity.vw_Users LANGUAGE sql AS $$
    SELECT v.* FROM WebSecurity.vw_Users v JOIN WebSecurity.Users u ON u.ID = v.ID
    WHERE (lower(u.Email) = lower(prmUserEmail) OR lower(u.Username) = lower(prmUserEmail)) AND u.IsActive = '1'
      AND u.PasswordHash = WebSecurity.HashPassword(u.PasswordSalt, prmUserPassword);
$$;

-- [WebSecurity].[GetUserByEmail]
CREATE OR REPLACE FUNCTION WebSecurity.GetUserByEmail(prmUserEmail varchar)
RETURNS SETOF WebSecurity.vw_Users LANGUAGE sql AS $$
    SELECT * FROM WebSecurity.vw_Users WHERE lower(Email) = lower(prmUserEmail);
$$;

-- [WebSecurity].[UpdateUserLastLogin]
CREATE OR REPLACE FUNCTION WebSecurity.UpdateUserLastLogin(prmUserID int, IsNativeAppLogin boolean)
RETURNS void LANGUAGE sql AS $$
    UPDATE WebSecurity.Users SET LastLoginDT = now(),
        NativeAppLastLoginDT = CASE WHEN IsNativeAppLogin THEN now() ELSE NativeAppLastLoginDT END
    WHERE ID = prmUserID;
$$;

-- The accounts that group users and farms.
DROP TABLE IF EXISTS WebSecurity.tb_Accounts CASCADE;
CREATE TABLE WebSecurity.tb_Accounts (
    AccountID serial PRIMARY KEY,
    AccountName varchar(100) NOT NULL,
    CreatedUserID int,
    OwnerUserID int,
    CreatedDT timestamp DEFAULT now(),
    AccountPassword varchar(100),
    Comments varchar(500),
    IsActive boolean NOT NULL DEFAULT true
);

-- The invitations of e-mail addresses to accounts.
DROP TABLE IF EXISTS WebSecurity.tb_PendingInvitations CASCADE;
CREATE TABLE WebSecurity.tb_PendingInvitations (
    ID serial PRIMARY KEY,
    AccountID int NOT NULL,
    CreatedUserID int,
    CreatedDT timestamp DEFAULT now(),
    UserEmailAddress varchar(200) NOT NULL,
    AccessTypeID int NOT NULL,
    Comments varchar(500),
    IsActive boolean NOT NULL DEFAULT true,
    ActivationResponseTypeID int NOT NULL DEFAULT 0,
    ActivationResponseTypeDT timestamp,
    UserDisplayName varchar(100),
    SentDT timestamp,
    UserID int
);

-- [WebSecurity].[GetUserPendingInvitations]: the open invitations of an e-mail address, with the account's and inviter's names.
CREATE OR REPLACE FUNCTION WebSecurity.GetUserPendingInvitations(prmUserEmail varchar)
RETURNS TABLE (ID int, AccountID int, CreatedUserID int, CreatedDT timestamp, UserEmailAddress varchar, AccessTypeID int,
    Comments varchar, IsActive boolean, ActivationResponseTypeID int, ActivationResponseTypeDT timestamp, UserDisplayName varchar,
    SentDT timestamp, UserID int, AccountName varchar, CreatedUserName varchar) LANGUAGE sql AS $$
    SELECT i.ID, i.AccountID, i.CreatedUserID, i.CreatedDT, i.UserEmailAddress, i.AccessTypeID, i.Comments, i.IsActive,
           i.ActivationResponseTypeID, i.ActivationResponseTypeDT, i.UserDisplayName, i.SentDT, i.UserID, a.AccountName, u.DisplayName
    FROM WebSecurity.tb_PendingInvitations i
    JOIN WebSecurity.tb_Accounts a ON a.AccountID = i.AccountID
    LEFT JOIN WebSecurity.Users u ON u.ID = i.CreatedUserID
    WHERE lower(i.UserEmailAddress) = lower(prmUserEmail) AND i.IsActive AND i.ActivationResponseTypeID = 0;
$$;

-- The farms of each account (RegisterGatewayToWeb writes them through a DataTable).
DROP TABLE IF EXISTS WebSecurity.tbRel_GatewaysAccounts CASCADE;
CREATE TABLE WebSecurity.tbRel_GatewaysAccounts (
    ID serial PRIMARY KEY,
    GatewayID int NOT NULL,
    AccountID int NOT NULL,
    CreatedUserID int,
    CreatedDT timestamp DEFAULT now()
);

-- The tokens of the reset-password e-mails (ForgotPassword makes one, ResetPassword spends it within a day).
DROP TABLE IF EXISTS WebSecurity.tb_ResetPasswordTokens CASCADE;
CREATE TABLE WebSecurity.tb_ResetPasswordTokens (
    Token varchar(36) PRIMARY KEY,
    UserID int NOT NULL,
    CreatedDT timestamp NOT NULL DEFAULT now(),
    UsedDT timestamp
);

-- [WebSecurity].[CreateResetPasswordToken]
CREATE OR REPLACE FUNCTION WebSecurity.CreateResetPasswordToken(prmUserID int)
RETURNS TABLE (Token varchar) LANGUAGE sql AS $$
    INSERT INTO WebSecurity.tb_ResetPasswordTokens (Token, UserID) VALUES (md5(random()::text || clock_timestamp()::text), prmUserID)
    RETURNING tb_ResetPasswordTokens.Token;
$$;

-- [WebSecurity].[ResetPassword]: sets the password of the token's user; the user's ID, or no row for an unknown, spent or old token.
CREATE OR REPLACE FUNCTION WebSecurity.ResetPassword(prmToken varchar, prmNewPassword varchar)
RETURNS TABLE (UserID int) LANGUAGE sql AS $$
    WITH t AS (
        UPDATE WebSecurity.tb_ResetPasswordTokens SET UsedDT = now()
        WHERE Token = prmToken AND UsedDT IS NULL AND CreatedDT > now() - interval '1 day'
        RETURNING tb_ResetPasswordTokens.UserID)
    UPDATE WebSecurity.Users u SET PasswordHash = WebSecurity.HashPassword(u.PasswordSalt, prmNewPassword)
    FROM t WHERE u.ID = t.UserID
    RETURNING u.ID;
$$;

-- The user's settings (CheckLogin reads them by [AP_GetUserSettings], SaveFarmUser writes them by [VelvonoWeb].[SaveUserSettings]).
DROP TABLE IF EXISTS WebSecurity.tb_UserSettings CASCADE;
CREATE TABLE WebSecurity.tb_UserSettings (
    UserID int PRIMARY KEY,
    Language varchar(50),
    TempUnit varchar(10), LengthUnit varchar(10), WeightUnit varchar(10), VolumeUnit varchar(10),
    PressureUnit varchar(10), CapacityUnit varchar(10), WindSpeedUnit varchar(10),
    IsFeedStandByActive boolean,
    FeedStandByIntervalInMinutes int
);

-- [AP_GetUserSettings] (no schema named: the default one)
CREATE OR REPLACE FUNCTION public.AP_GetUserSettings(UserID int)
RETURNS SETOF WebSecurity.tb_UserSettings LANGUAGE sql AS $$
    SELECT * FROM WebSecurity.tb_UserSettings s WHERE s.UserID = AP_GetUserSettings.UserID;
$$;

-- [VelvonoWeb].[SaveUserSettings]: the user's details and settings; an empty password keeps the old one.
CREATE OR REPLACE FUNCTION VelvonoWeb.SaveUserSettings(UserID int, DisplayName varchar, EmailAddress varchar, PhoneNumber varchar,
    Language varchar, TempUnit varchar, LengthUnit varchar, WeightUnit varchar, VolumeUnit varchar, PressureUnit varchar,
    CapacityUnit varchar, WindSpeedUnit varchar, Password varchar, IsFeedStandByActive boolean, FeedStandByIntervalInMinutes int)
RETURNS void LANGUAGE sql AS $$
    UPDATE WebSecurity.Users u SET DisplayName = SaveUserSettings.DisplayName, Email = SaveUserSettings.EmailAddress,
        PhoneNumber = SaveUserSettings.PhoneNumber,
        PasswordHash = CASE WHEN coalesce(SaveUserSettings.Password, '') = '' THEN u.PasswordHash
                            ELSE WebSecurity.HashPassword(u.PasswordSalt, SaveUserSettings.Password) END
    WHERE u.ID = SaveUserSettings.UserID;
    INSERT INTO WebSecurity.tb_UserSettings VALUES (SaveUserSettings.UserID, SaveUserSettings.Language, SaveUserSettings.TempUnit,
        SaveUserSettings.LengthUnit, SaveUserSettings.WeightUnit, SaveUserSettings.VolumeUnit, SaveUserSettings.PressureUnit,
        SaveUserSettings.CapacityUnit, SaveUserSettings.WindSpeedUnit, SaveUserSettings.IsFeedStandByActive, SaveUserSettings.FeedStandByIntervalInMinutes)
    ON CONFLICT (UserID) DO UPDATE SET Language = EXCLUDED.Language, TempUnit = EXCLUDED.TempUnit, LengthUnit = EXCLUDED.LengthUnit,
        WeightUnit = EXCLUDED.WeightUnit, VolumeUnit = EXCLUDED.VolumeUnit, PressureUnit = EXCLUDED.PressureUnit,
        CapacityUnit = EXCLUDED.CapacityUnit, WindSpeedUnit = EXCLUDED.WindSpeedUnit, IsFeedStandByActive = EXCLUDED.IsFeedStandByActive,
        FeedStandByIntervalInMinutes = EXCLUDED.FeedStandByIntervalInMinutes;
$$;

-- [VelvonoWeb].[AddAnalyticsUserLog]: one login of a user with an analytics ID.
DROP TABLE IF EXISTS VelvonoWeb.tb_AnalyticsUserLog CASCADE;
CREATE TABLE VelvonoWeb.tb_AnalyticsUserLog (
    ID serial PRIMARY KEY, UserID int, AnalyticsID varchar(100), UserName varchar(200), DisplayName varchar(200), CreatedDT timestamp DEFAULT now()
);
CREATE OR REPLACE FUNCTION VelvonoWeb.AddAnalyticsUserLog(UserID int, AnalyticsID varchar, UserName varchar, DisplayName varchar)
RETURNS TABLE (ID int) LANGUAGE sql AS $$
    INSERT INTO VelvonoWeb.tb_AnalyticsUserLog (UserID, AnalyticsID, UserName, DisplayName)
    VALUES (AddAnalyticsUserLog.UserID, AddAnalyticsUserLog.AnalyticsID, AddAnalyticsUserLog.UserName, AddAnalyticsUserLog.DisplayName)
    RETURNING tb_AnalyticsUserLog.ID;
$$;

-- VelvonoWeb.TesterRegisterGateway: the factory registers a Commbox by its serial number, which becomes its gateway code.
CREATE OR REPLACE FUNCTION VelvonoWeb.TesterRegisterGateway(prmComments varchar, prmSerialNumber varchar, prmVersionNumber varchar, prmRegisteredByUserID int)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO VelvonoWeb.tb_RegisteredGateways (GatewayCode, SerialNumber, Comments, VersionNumber, RegisteredByUserID)
    VALUES (prmSerialNumber, prmSerialNumber, prmComments, prmVersionNumber, prmRegisteredByUserID);
$$;

-- VelvonoWeb.TestUserLogin: the factory tester's login on the central site (DalraZoTestCommboxBL's clsMngStat_TestsRunner.Login): the active web user of that name or e-mail and password.
CREATE OR REPLACE FUNCTION VelvonoWeb.TestUserLogin(prmUsername varchar, prmPassword varchar)
RETURNS TABLE (ID int, FirstName varchar, LastName varchar, Username varchar, Email varchar, Phone varchar) LANGUAGE sql AS $$
    SELECT ID, FirstName, LastName, Username, Email, PhoneNumber FROM WebSecurity.ValidateUserLogin(prmUsername, prmPassword);
$$;

-- VelvonoWeb.UpdateGatewayInfo: the state a connected gateway reports; a gateway not yet known is added.
CREATE OR REPLACE FUNCTION VelvonoWeb.UpdateGatewayInfo(GatewayCode varchar, GatewayAliasName varchar, RegionCode varchar, RegionUrl varchar,
    GatewayType int, IsConnectedToWeb boolean, IsScanningFarmHouses boolean, VersionNumber varchar, RnblVersion varchar, HousesCount int,
    ConnectedUsersCount int, ConnectedFromCountry varchar, TeamViewerID varchar, IsHasTouch boolean, DealerID int,
    ContactPhoneNumber varchar, ContactEmailAddress varchar, ContactAddress varchar)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_variable
BEGIN
    IF NOT EXISTS (SELECT 1 FROM VelvonoWeb.tb_RegisteredGateways g WHERE g.GatewayCode = GatewayCode) THEN
        INSERT INTO VelvonoWeb.tb_RegisteredGateways (GatewayCode, SerialNumber) VALUES (GatewayCode, GatewayCode);
    END IF;
    UPDATE VelvonoWeb.tb_RegisteredGateways g SET GatewayAliasName = GatewayAliasName, RegionCode = RegionCode, RegionUrl = RegionUrl,
        GatewayType = GatewayType, IsConnectedToWeb = IsConnectedToWeb, IsScanningFarmHouses = IsScanningFarmHouses,
        VersionNumber = VersionNumber, RnblVersion = RnblVersion, HousesCount = HousesCount, ConnectedUsersCount = ConnectedUsersCount,
        ConnectedFromCountry = ConnectedFromCountry, TeamViewerID = TeamViewerID, IsHasTouch = IsHasTouch, DealerID = DealerID,
        ContactPhoneNumber = ContactPhoneNumber, ContactEmailAddress = ContactEmailAddress, ContactAddress = ContactAddress,
        LastConnectedDT = CASE WHEN IsConnectedToWeb THEN now() ELSE g.LastConnectedDT END,
        LastDisconnectedDT = CASE WHEN IsConnectedToWeb THEN g.LastDisconnectedDT ELSE now() END
    WHERE g.GatewayCode = GatewayCode;
END $$;

-- The farms and users that the admin blocks (SaveBlockedFarms and SaveBlockedUsers write them through a DataTable).
DROP TABLE IF EXISTS VelvonoWeb.tb_BlockedGateways CASCADE;
CREATE TABLE VelvonoWeb.tb_BlockedGateways (
    ID serial PRIMARY KEY, GatewayCode varchar(50), GatewayAliasName varchar(100), Comments varchar(500), CreatedDT timestamp DEFAULT now()
);
DROP TABLE IF EXISTS VelvonoWeb.tb_BlockedGatewayUsers CASCADE;
CREATE TABLE VelvonoWeb.tb_BlockedGatewayUsers (
    ID serial PRIMARY KEY, GatewayCode varchar(50), UserName varchar(200), Comments varchar(500), CreatedDT timestamp DEFAULT now()
);

-- [VelvonoWeb].[GetBlockedGateways]: the blocks of that code or alias name; all of them when neither is given.
CREATE OR REPLACE FUNCTION VelvonoWeb.GetBlockedGateways(GatewayCode varchar, GatewayAliasName varchar)
RETURNS SETOF VelvonoWeb.tb_BlockedGateways LANGUAGE sql AS $$
    SELECT * FROM VelvonoWeb.tb_BlockedGateways b
    WHERE (coalesce(GetBlockedGateways.GatewayCode, '') = '' AND coalesce(GetBlockedGateways.GatewayAliasName, '') = '')
       OR b.GatewayCode = GetBlockedGateways.GatewayCode OR b.GatewayAliasName = GetBlockedGateways.GatewayAliasName;
$$;

-- [VelvonoWeb].[GetBlockedGatewayUsers]: the blocks of that user (on that farm, or on all farms where the block names none).
CREATE OR REPLACE FUNCTION VelvonoWeb.GetBlockedGatewayUsers(GatewayCode varchar, UserName varchar)
RETURNS SETOF VelvonoWeb.tb_BlockedGatewayUsers LANGUAGE sql AS $$
    SELECT * FROM VelvonoWeb.tb_BlockedGatewayUsers b
    WHERE (coalesce(GetBlockedGatewayUsers.GatewayCode, '') = '' OR coalesce(b.GatewayCode, '') IN ('', GetBlockedGatewayUsers.GatewayCode))
      AND (coalesce(GetBlockedGatewayUsers.UserName, '') = '' OR lower(b.UserName) = lower(GetBlockedGatewayUsers.UserName));
$$;

-- The regions, hosting sites and the server of each region and gateway version (GetGatewayServerUrl).
DROP TABLE IF EXISTS VelvonoWeb.tb_Regions CASCADE;
CREATE TABLE VelvonoWeb.tb_Regions (RegionCode varchar(50) PRIMARY KEY, RegionName varchar(100), URL varchar(200));
CREATE OR REPLACE FUNCTION VelvonoWeb.GetRegions() RETURNS SETOF VelvonoWeb.tb_Regions LANGUAGE sql AS $$
    SELECT * FROM VelvonoWeb.tb_Regions ORDER BY RegionName;
$$;
CREATE OR REPLACE FUNCTION VelvonoWeb.GetRegion(RegionCode varchar) RETURNS SETOF VelvonoWeb.tb_Regions LANGUAGE sql AS $$
    SELECT * FROM VelvonoWeb.tb_Regions r WHERE r.RegionCode = GetRegion.RegionCode;
$$;
DROP TABLE IF EXISTS VelvonoWeb.tb_HostingSites CASCADE;
CREATE TABLE VelvonoWeb.tb_HostingSites (HostingSiteCode varchar(50) PRIMARY KEY, URL varchar(200));
CREATE OR REPLACE FUNCTION VelvonoWeb.GetHostingSites() RETURNS SETOF VelvonoWeb.tb_HostingSites LANGUAGE sql AS $$
    SELECT * FROM VelvonoWeb.tb_HostingSites;
$$;
DROP TABLE IF EXISTS VelvonoWeb.tbRel_GatewaysHostingSites CASCADE;
CREATE TABLE VelvonoWeb.tbRel_GatewaysHostingSites (GatewayCode varchar(50) PRIMARY KEY, HostingSiteCode varchar(50) NOT NULL);
CREATE OR REPLACE FUNCTION VelvonoWeb.GetRegisteredGatewaysHostingSites()
RETURNS TABLE (GatewayCode varchar, HostingSiteCode varchar) LANGUAGE sql AS $$
    SELECT h.GatewayCode, h.HostingSiteCode FROM VelvonoWeb.tbRel_GatewaysHostingSites h
    JOIN VelvonoWeb.tb_RegisteredGateways g ON g.GatewayCode = h.GatewayCode;
$$;
DROP TABLE IF EXISTS VelvonoWeb.tb_GatewayVersionsServerUrls CASCADE;
CREATE TABLE VelvonoWeb.tb_GatewayVersionsServerUrls (
    ID serial PRIMARY KEY, RegionCode varchar(50) NOT NULL, GatewayVersion varchar(50) NOT NULL, ServerUrlSuffix varchar(200) NOT NULL
);
CREATE OR REPLACE FUNCTION VelvonoWeb.GetGatewayVersionsServerUrls() RETURNS SETOF VelvonoWeb.tb_GatewayVersionsServerUrls LANGUAGE sql AS $$
    SELECT * FROM VelvonoWeb.tb_GatewayVersionsServerUrls;
$$;

-- The licences the web server gives the gateways (ActivateGatewayLicense, CheckActiveGatewayLicense).
DROP TABLE IF EXISTS VelvonoWeb.tb_GatewayLicenses CASCADE;
CREATE TABLE VelvonoWeb.tb_GatewayLicenses (
    ID serial PRIMARY KEY, GatewayCode varchar(50) NOT NULL, EffectiveDT timestamp NOT NULL, ExpirationDT timestamp NOT NULL,
    IsActive boolean NOT NULL, MacAddress varchar(500), LicenseKey varchar(100) NOT NULL, CreatedDT timestamp DEFAULT now()
);
-- [VelvonoWeb].[AddGatewayLicense]: the new licence of the gateway; an active one ends the gateway's others.
CREATE OR REPLACE FUNCTION VelvonoWeb.AddGatewayLicense(GatewayCode varchar, EffectiveDT timestamp, ExpirationDT timestamp, IsActive boolean,
    MacAddress varchar, LicenseKey varchar)
RETURNS void LANGUAGE sql AS $$
    UPDATE VelvonoWeb.tb_GatewayLicenses l SET IsActive = false WHERE l.GatewayCode = AddGatewayLicense.GatewayCode AND AddGatewayLicense.IsActive;
    INSERT INTO VelvonoWeb.tb_GatewayLicenses (GatewayCode, EffectiveDT, ExpirationDT, IsActive, MacAddress, LicenseKey)
    VALUES (AddGatewayLicense.GatewayCode, AddGatewayLicense.EffectiveDT, AddGatewayLicense.ExpirationDT, AddGatewayLicense.IsActive,
            AddGatewayLicense.MacAddress, AddGatewayLicense.LicenseKey);
$$;
-- [VelvonoWeb].[GetActiveGatewayLicense]: the gateway's active licences (the caller checks their dates and MAC addresses).
CREATE OR REPLACE FUNCTION VelvonoWeb.GetActiveGatewayLicense(GatewayCode varchar)
RETURNS SETOF VelvonoWeb.tb_GatewayLicenses LANGUAGE sql AS $$
    SELECT * FROM VelvonoWeb.tb_GatewayLicenses l WHERE l.GatewayCode = GetActiveGatewayLicense.GatewayCode AND l.IsActive ORDER BY l.ID DESC;
$$;

-- The alarm e-mails relayed for the gateways (SendAlarmsEmail), one row an address.
DROP TABLE IF EXISTS VelvonoWeb.tb_GatewaysEmailAlarmsHistory CASCADE;
CREATE TABLE VelvonoWeb.tb_GatewaysEmailAlarmsHistory (
    ID serial PRIMARY KEY, GatewayCode varchar(50) NOT NULL, SendTaskID varchar(36) NOT NULL, EmailAddress varchar(200),
    EmailContent text, IsEmailSentSuccess boolean, EmailSendError text, CreatedDT timestamp NOT NULL DEFAULT now()
);
-- [VelvonoWeb].[SaveGatewaysAlarmsEmailSendResult]: EmailSendResult is <Root><Item EmailAddress=".." EmailContent=".." IsEmailSentSuccess=".." EmailSendError=".."/></Root>.
CREATE OR REPLACE FUNCTION VelvonoWeb.SaveGatewaysAlarmsEmailSendResult(GatewayCode varchar, SendTaskID varchar, EmailSendResult text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO VelvonoWeb.tb_GatewaysEmailAlarmsHistory (GatewayCode, SendTaskID, EmailAddress, EmailContent, IsEmailSentSuccess, EmailSendError)
    SELECT SaveGatewaysAlarmsEmailSendResult.GatewayCode, SaveGatewaysAlarmsEmailSendResult.SendTaskID,
           x.EmailAddress, x.EmailContent, lower(x.IsEmailSentSuccess) = 'true', x.EmailSendError
    FROM xmltable('/Root/Item' PASSING CAST(SaveGatewaysAlarmsEmailSendResult.EmailSendResult AS xml) COLUMNS
        EmailAddress text PATH '@EmailAddress', EmailContent text PATH '@EmailContent',
        IsEmailSentSuccess text PATH '@IsEmailSentSuccess', EmailSendError text PATH '@EmailSendError') AS x;
$$;
CREATE OR REPLACE FUNCTION VelvonoWeb.GetGatewaysEmailAlarmsHistory(GatewayCode varchar)
RETURNS SETOF VelvonoWeb.tb_GatewaysEmailAlarmsHistory LANGUAGE sql AS $$
    SELECT * FROM VelvonoWeb.tb_GatewaysEmailAlarmsHistory h WHERE h.GatewayCode = GetGatewaysEmailAlarmsHistory.GatewayCode ORDER BY h.ID DESC;
$$;
-- [VelvonoWeb].[ClearOldGatewaysEmailAlarmsHistory]: keeps the gateway's last 30 days.
CREATE OR REPLACE FUNCTION VelvonoWeb.ClearOldGatewaysEmailAlarmsHistory(GatewayCode varchar)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM VelvonoWeb.tb_GatewaysEmailAlarmsHistory h
    WHERE h.GatewayCode = ClearOldGatewaysEmailAlarmsHistory.GatewayCode AND h.CreatedDT < now() - interval '30 days';
$$;

-- The users of each account and their access type (eAccessType: 1 Admin, 2 ReadWrite, 3 ReadOnly ...).
DROP TABLE IF EXISTS WebSecurity.tbRel_UsersAccounts CASCADE;
CREATE TABLE WebSecurity.tbRel_UsersAccounts (
    UserID int NOT NULL, AccountID int NOT NULL, AccessTypeID int NOT NULL, CreatedUserID int, CreatedDT timestamp NOT NULL DEFAULT now(),
    LastUpdatedUserID int, LastUpdatedDT timestamp NOT NULL DEFAULT now(), IsActive boolean NOT NULL DEFAULT true, PRIMARY KEY (UserID, AccountID)
);

-- [WebSecurity].[CreateAccount]: a new account with its owner as admin; no row when the owner has an account of that name.
CREATE OR REPLACE FUNCTION WebSecurity.CreateAccount(prmOwnerUserID int, prmAccountName varchar, prmAccountPassword varchar)
RETURNS TABLE (AccountID int) LANGUAGE plpgsql AS $$
DECLARE newID int;
BEGIN
    IF EXISTS (SELECT 1 FROM WebSecurity.tb_Accounts a WHERE a.OwnerUserID = prmOwnerUserID AND lower(a.AccountName) = lower(prmAccountName) AND a.IsActive) THEN
        RETURN;
    END IF;
    INSERT INTO WebSecurity.tb_Accounts (AccountName, CreatedUserID, OwnerUserID, AccountPassword)
    VALUES (prmAccountName, prmOwnerUserID, prmOwnerUserID, prmAccountPassword) RETURNING tb_Accounts.AccountID INTO newID;
    INSERT INTO WebSecurity.tbRel_UsersAccounts (UserID, AccountID, AccessTypeID, CreatedUserID, LastUpdatedUserID)
    VALUES (prmOwnerUserID, newID, 1, prmOwnerUserID, prmOwnerUserID);
    RETURN QUERY SELECT newID;
END $$;

-- [WebSecurity].[GetAccountActiveUsers]: the users of an account, with the account's name (prmIsActive false: the removed ones).
DROP FUNCTION IF EXISTS WebSecurity.GetAccountActiveUsers(int);
CREATE OR REPLACE FUNCTION WebSecurity.GetAccountActiveUsers(prmAccountID int, prmIsActive boolean DEFAULT true)
RETURNS TABLE (ID int, FirstName varchar, LastName varchar, Email varchar, Username varchar, IsActive varchar, DisplayName varchar,
    PhoneNumber varchar, AccountDisplayName varchar, AccessTypeID int, CreatedDT timestamp, CreatedUserID int, LastUpdatedDT timestamp,
    LastUpdatedUserID int) LANGUAGE sql AS $$
    SELECT u.ID, u.FirstName, u.LastName, u.Email, u.Username, u.IsActive, u.DisplayName, u.PhoneNumber, a.AccountName, r.AccessTypeID,
           r.CreatedDT, r.CreatedUserID, r.LastUpdatedDT, r.LastUpdatedUserID
    FROM WebSecurity.tbRel_UsersAccounts r
    JOIN WebSecurity.Users u ON u.ID = r.UserID
    JOIN WebSecurity.tb_Accounts a ON a.AccountID = r.AccountID
    WHERE r.AccountID = prmAccountID AND r.IsActive = prmIsActive ORDER BY u.ID;
$$;

-- [WebSecurity].[AddPendingInvitation]: an invitation sent by an account's admin.
CREATE OR REPLACE FUNCTION WebSecurity.AddPendingInvitation(prmAccountID int, prmCreatedUserID int, prmUserEmailAddress varchar,
    prmAccessTypeID int, prmUserDisplayName varchar, prmComments varchar)
RETURNS TABLE (ID int) LANGUAGE sql AS $$
    INSERT INTO WebSecurity.tb_PendingInvitations (AccountID, CreatedUserID, UserEmailAddress, AccessTypeID, UserDisplayName, Comments, SentDT, UserID)
    VALUES (prmAccountID, prmCreatedUserID, prmUserEmailAddress, prmAccessTypeID, prmUserDisplayName, prmComments, now(),
            (SELECT u.ID FROM WebSecurity.Users u WHERE lower(u.Email) = lower(prmUserEmailAddress)))
    RETURNING tb_PendingInvitations.ID;
$$;

-- [WebSecurity].[GetAccountInvitedUsers]: the account's invitations that wait for an answer.
CREATE OR REPLACE FUNCTION WebSecurity.GetAccountInvitedUsers(prmAccountID int)
RETURNS SETOF WebSecurity.tb_PendingInvitations LANGUAGE sql AS $$
    SELECT * FROM WebSecurity.tb_PendingInvitations i WHERE i.AccountID = prmAccountID AND i.IsActive AND i.ActivationResponseTypeID = 0 ORDER BY i.ID;
$$;

-- [WebSecurity].[UpdatePendingInvitation]: an admin changes the access type of an invitation or takes it back (prmIsActive false).
CREATE OR REPLACE FUNCTION WebSecurity.UpdatePendingInvitation(prmID int, prmAccountID int, prmAccessTypeID int, prmIsActive boolean)
RETURNS void LANGUAGE sql AS $$
    UPDATE WebSecurity.tb_PendingInvitations SET AccessTypeID = prmAccessTypeID, IsActive = prmIsActive WHERE ID = prmID AND AccountID = prmAccountID;
$$;

-- [WebSecurity].[AnswerPendingInvitation]: the invited user accepts (1) or rejects (2) an invitation to his e-mail; accepting joins him to the account.
CREATE OR REPLACE FUNCTION WebSecurity.AnswerPendingInvitation(prmID int, prmUserID int, prmActivationResponseTypeID int)
RETURNS void LANGUAGE sql AS $$
    WITH i AS (
        UPDATE WebSecurity.tb_PendingInvitations p SET ActivationResponseTypeID = prmActivationResponseTypeID, ActivationResponseTypeDT = now(), UserID = prmUserID
        FROM WebSecurity.Users u
        WHERE p.ID = prmID AND u.ID = prmUserID AND lower(p.UserEmailAddress) = lower(u.Email) AND p.IsActive AND p.ActivationResponseTypeID = 0
        RETURNING p.AccountID, p.AccessTypeID, p.CreatedUserID)
    INSERT INTO WebSecurity.tbRel_UsersAccounts (UserID, AccountID, AccessTypeID, CreatedUserID, LastUpdatedUserID)
    SELECT prmUserID, i.AccountID, i.AccessTypeID, i.CreatedUserID, prmUserID FROM i WHERE prmActivationResponseTypeID = 1
    ON CONFLICT (UserID, AccountID) DO UPDATE SET AccessTypeID = EXCLUDED.AccessTypeID, LastUpdatedDT = now(), IsActive = true;
$$;

-- [VelvonoWeb].[CheckIfGatewayAliasNameIsAvailable]: the accounts (of those IDs, "1,2", or else of the user) where another farm
-- already has that alias name; none: the name is free.
CREATE OR REPLACE FUNCTION VelvonoWeb.CheckIfGatewayAliasNameIsAvailable(GatewayCode varchar, GatewayAliasName varchar, AccountIDs varchar, UserID int)
RETURNS TABLE (AccountID int, AccountName varchar) LANGUAGE sql AS $$
    SELECT DISTINCT a.AccountID, a.AccountName
    FROM WebSecurity.tb_Accounts a
    JOIN WebSecurity.tbRel_GatewaysAccounts ga ON ga.AccountID = a.AccountID
    JOIN VelvonoWeb.tb_RegisteredGateways g ON g.ID = ga.GatewayID
    WHERE lower(g.GatewayAliasName) = lower(CheckIfGatewayAliasNameIsAvailable.GatewayAliasName)
      AND g.GatewayCode <> CheckIfGatewayAliasNameIsAvailable.GatewayCode
      AND (a.AccountID = ANY (string_to_array(coalesce(CheckIfGatewayAliasNameIsAvailable.AccountIDs, ''), ',')::int[])
           OR (coalesce(CheckIfGatewayAliasNameIsAvailable.AccountIDs, '') = '' AND a.AccountID IN
               (SELECT r.AccountID FROM WebSecurity.tbRel_UsersAccounts r WHERE r.UserID = CheckIfGatewayAliasNameIsAvailable.UserID)));
$$;

-- [VelvonoWeb].[ChangeGatewayAliasName]: names the farm; with GatewayCodeToRepalce, the farm registered under that code takes the
-- new gateway's code (a replaced Commbox). Returns the farm's ID.
CREATE OR REPLACE FUNCTION VelvonoWeb.ChangeGatewayAliasName(GatewayCode varchar, GatewayAliasName varchar, GatewayCodeToRepalce varchar)
RETURNS TABLE (ID int) LANGUAGE sql AS $$
    UPDATE VelvonoWeb.tb_RegisteredGateways g SET GatewayCode = ChangeGatewayAliasName.GatewayCode,
        GatewayAliasName = ChangeGatewayAliasName.GatewayAliasName, LastAliasNameChangeDT = now()
    WHERE g.GatewayCode = coalesce(nullif(ChangeGatewayAliasName.GatewayCodeToRepalce, ''), ChangeGatewayAliasName.GatewayCode)
    RETURNING g.ID;
$$;

-- The product versions offered as online upgrades (InitAvailableLorviNors) and the latest version of the web product.
DROP TABLE IF EXISTS VelvonoWeb.tb_ProductVersions CASCADE;
CREATE TABLE VelvonoWeb.tb_ProductVersions (
    ID serial PRIMARY KEY, ProductTypeID int NOT NULL, DeviceTypeID int, Version varchar(50) NOT NULL, ControllerType varchar(50),
    MinControllerVersion varchar(50), MaxControllerVersion varchar(50), UpdFileHash varchar(100), IsActive boolean NOT NULL DEFAULT true,
    CreatedDT timestamp NOT NULL DEFAULT now()
);
CREATE OR REPLACE FUNCTION VelvonoWeb.GetAvailableOnlineUpgrades() RETURNS SETOF VelvonoWeb.tb_ProductVersions LANGUAGE sql AS $$
    SELECT * FROM VelvonoWeb.tb_ProductVersions WHERE IsActive ORDER BY ID;
$$;
-- [VelvonoWeb].[UpdateProductVersionsUpdFilesHash]: <Root><Item ID=".." UpdFileHash=".."/></Root>
CREATE OR REPLACE FUNCTION VelvonoWeb.UpdateProductVersionsUpdFilesHash(ProductVersionsUpdFilesHash text) RETURNS void LANGUAGE sql AS $$
    UPDATE VelvonoWeb.tb_ProductVersions p SET UpdFileHash = x.UpdFileHash
    FROM xmltable('/Root/Item' PASSING CAST(ProductVersionsUpdFilesHash AS xml) COLUMNS ID int PATH '@ID', UpdFileHash text PATH '@UpdFileHash') AS x
    WHERE p.ID = x.ID;
$$;
CREATE OR REPLACE FUNCTION VelvonoWeb.GetLatestProductVersion(prmProductTypeID int)
RETURNS TABLE (Version varchar) LANGUAGE sql AS $$
    SELECT p.Version FROM VelvonoWeb.tb_ProductVersions p WHERE p.ProductTypeID = prmProductTypeID AND p.IsActive
    ORDER BY string_to_array(p.Version, '.')::int[] DESC LIMIT 1;
$$;

-- The versions of the web application and its phone apps (GetLastVersionInfo: the newest).
DROP TABLE IF EXISTS VelvonoWeb.tb_VersionInfo CASCADE;
CREATE TABLE VelvonoWeb.tb_VersionInfo (
    VersionID serial PRIMARY KEY, ValueDT timestamp NOT NULL DEFAULT now(), VersionNumber varchar(50), IOSVersion varchar(50),
    AndroidVersion varchar(50), Comments varchar(500)
);
CREATE OR REPLACE FUNCTION VelvonoWeb.GetLastVersionInfo() RETURNS SETOF VelvonoWeb.tb_VersionInfo LANGUAGE sql AS $$
    SELECT * FROM VelvonoWeb.tb_VersionInfo ORDER BY ValueDT DESC, VersionID DESC LIMIT 1;
$$;

-- [VelvonoWeb].[ClearOldLogFiles]: keeps the log records of the last days.
CREATE OR REPLACE FUNCTION VelvonoWeb.ClearOldLogFiles(NumberOfLastDaysOfLogsToKeep int) RETURNS void LANGUAGE sql AS $$
    DELETE FROM VelvonoWeb.tb_Log WHERE "TimeStamp" < now() - make_interval(days => NumberOfLastDaysOfLogsToKeep);
$$;

-- The access types an admin gives (eAccessType: 1 Admin, 2 ReadWrite, 3 ReadOnly).
DROP TABLE IF EXISTS WebSecurity.tbPrm_AccessTypes CASCADE;
CREATE TABLE WebSecurity.tbPrm_AccessTypes (
    AccessTypeID int PRIMARY KEY, DisplayText varchar(100), OrderID int NOT NULL, IsActive boolean NOT NULL DEFAULT true, LevelID int NOT NULL,
    CreatedUserID int, CreatedDT timestamp DEFAULT now(), LastUpdatedUserID int, LastUpdatedDT timestamp DEFAULT now()
);
INSERT INTO WebSecurity.tbPrm_AccessTypes (AccessTypeID, DisplayText, OrderID, LevelID) VALUES (1, 'Admin', 1, 1), (2, 'ReadWrite', 2, 2), (3, 'ReadOnly', 3, 3);
CREATE OR REPLACE FUNCTION WebSecurity.GetAccessTypes() RETURNS SETOF WebSecurity.tbPrm_AccessTypes LANGUAGE sql AS $$
    SELECT * FROM WebSecurity.tbPrm_AccessTypes WHERE IsActive ORDER BY OrderID;
$$;

-- [WebSecurity].[GetAccountRemovedUsers]: the users taken out of an account.
CREATE OR REPLACE FUNCTION WebSecurity.GetAccountRemovedUsers(prmAccountID int)
RETURNS TABLE (ID int, FirstName varchar, LastName varchar, Email varchar, Username varchar, IsActive varchar, DisplayName varchar,
    PhoneNumber varchar, AccountDisplayName varchar, AccessTypeID int, CreatedDT timestamp, CreatedUserID int, LastUpdatedDT timestamp,
    LastUpdatedUserID int) LANGUAGE sql AS $$
    SELECT * FROM WebSecurity.GetAccountActiveUsers(prmAccountID, false);
$$;

-- [WebSecurity].[SaveAccountUser]: a user joins an account with that access type, has it changed, or leaves it (prmIsActive false).
CREATE OR REPLACE FUNCTION WebSecurity.SaveAccountUser(prmUserID int, prmAccountID int, prmAccessTypeID int, prmIsActive boolean, prmSessionUserID int)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO WebSecurity.tbRel_UsersAccounts (UserID, AccountID, AccessTypeID, CreatedUserID, LastUpdatedUserID, IsActive)
    VALUES (prmUserID, prmAccountID, prmAccessTypeID, prmSessionUserID, prmSessionUserID, prmIsActive)
    ON CONFLICT (UserID, AccountID) DO UPDATE SET AccessTypeID = EXCLUDED.AccessTypeID, IsActive = EXCLUDED.IsActive,
        LastUpdatedUserID = EXCLUDED.LastUpdatedUserID, LastUpdatedDT = now();
$$;

-- [WebSecurity].[UpdateAccount]: an admin's changes to the account's details.
CREATE OR REPLACE FUNCTION WebSecurity.UpdateAccount(prmAccountID int, prmAccountName varchar, prmAccountPassword varchar, prmComments varchar, prmIsActive boolean)
RETURNS void LANGUAGE sql AS $$
    UPDATE WebSecurity.tb_Accounts SET AccountName = prmAccountName, AccountPassword = coalesce(prmAccountPassword, AccountPassword),
        Comments = prmComments, IsActive = prmIsActive
    WHERE AccountID = prmAccountID;
$$;

-- The sub-accounts of an account: its users reach a sub-account's farms (and its sub-accounts') with the relation's access type.
DROP TABLE IF EXISTS WebSecurity.tbRel_AccountsSubAccounts CASCADE;
CREATE TABLE WebSecurity.tbRel_AccountsSubAccounts (
    AccountID int NOT NULL, SubAccountID int NOT NULL, AccessTypeID int NOT NULL, CreatedDT timestamp NOT NULL DEFAULT now(),
    PRIMARY KEY (AccountID, SubAccountID)
);
CREATE OR REPLACE FUNCTION WebSecurity.SaveSubAccount(prmAccountID int, prmSubAccountID int, prmAccessTypeID int)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO WebSecurity.tbRel_AccountsSubAccounts (AccountID, SubAccountID, AccessTypeID) VALUES (prmAccountID, prmSubAccountID, prmAccessTypeID)
    ON CONFLICT (AccountID, SubAccountID) DO UPDATE SET AccessTypeID = EXCLUDED.AccessTypeID;
$$;
CREATE OR REPLACE FUNCTION WebSecurity.DeleteSubAccount(prmAccountID int, prmSubAccountID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM WebSecurity.tbRel_AccountsSubAccounts WHERE AccountID = prmAccountID AND SubAccountID = prmSubAccountID;
$$;

-- [WebSecurity].[GetUsersAccounts]: the accounts each user reaches (of one user, or of all with prmUserID null): his own, then
-- their sub-accounts below them (ParentAccountID), with the weakest access type on the way (a higher ID is weaker).
CREATE OR REPLACE FUNCTION WebSecurity.GetUsersAccounts(prmUserID int)
RETURNS TABLE (UserID int, ParentAccountID int, AccountID int, AccountName varchar, CreatedUserID int, OwnerUserID int, CreatedDT timestamp,
    AccountPassword varchar, Comments varchar, IsActive boolean, AccessTypeID_User int, AccessTypeID_hierarchy int, AccessTypeID int,
    OwnerName varchar) LANGUAGE sql AS $$
    WITH RECURSIVE h (UserID, ParentAccountID, AccountID, AccessTypeID_User, AccessTypeID, Path) AS (
        SELECT r.UserID, NULL::int, r.AccountID, r.AccessTypeID, r.AccessTypeID, ARRAY[r.AccountID]
        FROM WebSecurity.tbRel_UsersAccounts r WHERE r.IsActive AND (prmUserID IS NULL OR r.UserID = prmUserID)
        UNION ALL
        SELECT h.UserID, h.AccountID, s.SubAccountID, NULL::int, greatest(h.AccessTypeID, s.AccessTypeID), h.Path || s.SubAccountID
        FROM h JOIN WebSecurity.tbRel_AccountsSubAccounts s ON s.AccountID = h.AccountID WHERE NOT s.SubAccountID = ANY (h.Path))
    SELECT h.UserID, h.ParentAccountID, a.AccountID, a.AccountName, a.CreatedUserID, a.OwnerUserID, a.CreatedDT, a.AccountPassword, a.Comments,
           a.IsActive, h.AccessTypeID_User, h.AccessTypeID, h.AccessTypeID, coalesce(u.DisplayName, u.Username)
    FROM h JOIN WebSecurity.tb_Accounts a ON a.AccountID = h.AccountID LEFT JOIN WebSecurity.Users u ON u.ID = a.OwnerUserID
    ORDER BY h.UserID, a.AccountID;
$$;

-- [WebSecurity].[GetAccountSubAccounts]: the sub-accounts right below an account, with the relation's access type.
CREATE OR REPLACE FUNCTION WebSecurity.GetAccountSubAccounts(prmAccountID int)
RETURNS TABLE (AccountID int, AccountName varchar, CreatedUserID int, OwnerUserID int, CreatedDT timestamp, Comments varchar, IsActive boolean,
    AccessTypeID int, OwnerName varchar) LANGUAGE sql AS $$
    SELECT a.AccountID, a.AccountName, a.CreatedUserID, a.OwnerUserID, a.CreatedDT, a.Comments, a.IsActive, s.AccessTypeID, coalesce(u.DisplayName, u.Username)
    FROM WebSecurity.tbRel_AccountsSubAccounts s JOIN WebSecurity.tb_Accounts a ON a.AccountID = s.SubAccountID
    LEFT JOIN WebSecurity.Users u ON u.ID = a.OwnerUserID
    WHERE s.AccountID = prmAccountID ORDER BY a.AccountID;
$$;

-- [WebSecurity].[GetAccountsGateways]: the farms of every account.
CREATE OR REPLACE FUNCTION WebSecurity.GetAccountsGateways()
RETURNS TABLE (AccountID int, ID int, GatewayCode varchar, GatewayAliasName varchar, RegisterDT timestamp, LastConnectedDT timestamp,
    LastAliasNameChangeDT timestamp, LastDisconnectedDT timestamp, VersionNumber varchar, RnblVersion varchar, GatewayType int,
    ActivationDT timestamp, Comments varchar, IsActive boolean, IsConnectedToWeb boolean, IsHasTouch boolean, ConnectedFromCountry varchar,
    TeamViewerID varchar, ConnectedUsersCount int, HousesCount int, DealerID int) LANGUAGE sql AS $$
    SELECT ga.AccountID, g.ID, g.GatewayCode, g.GatewayAliasName, g.RegisterDT, g.LastConnectedDT, g.LastAliasNameChangeDT, g.LastDisconnectedDT,
           g.VersionNumber, g.RnblVersion, g.GatewayType, g.ActivationDT, g.Comments, g.IsActive, g.IsConnectedToWeb, g.IsHasTouch,
           g.ConnectedFromCountry, g.TeamViewerID, g.ConnectedUsersCount, g.HousesCount, g.DealerID
    FROM WebSecurity.tbRel_GatewaysAccounts ga JOIN VelvonoWeb.tb_RegisteredGateways g ON g.ID = ga.GatewayID ORDER BY g.ID;
$$;

-- [VelvonoWeb].[GetAdminFarms]: the admin's page of farms that match the filter (null: any), sorted. Two result sets, as cursors
-- (clsHelperMngIns_AdoDataSet.ExecuteSpDataSet reads them): the number of matching farms, then the page's farms with their owner.
CREATE OR REPLACE FUNCTION VelvonoWeb.GetAdminFarms(prmPageNumber int, prmPageSize int, prmSortDirection varchar, prmSortColumn varchar,
    prmAccountName varchar, prmAliasName varchar, prmGuid varchar, prmLastConnection_From timestamp, prmLastConnection_To timestamp,
    prmLastDisconnect_From timestamp, prmLastDisconnect_To timestamp, prmLastRegistration_From timestamp, prmLastRegistration_To timestamp,
    prmUsername varchar, prmVersionNumber varchar, prmIsConnectedToWeb boolean, prmUserID int)
RETURNS TABLE (ResultSetCursor refcursor) LANGUAGE plpgsql AS $$
DECLARE
    t text := 'r_' || md5(random()::text || clock_timestamp()::text);
    sortColumn text := coalesce((SELECT c.column_name FROM information_schema.columns c WHERE c.table_schema = 'velvonoweb'
        AND c.table_name = 'tb_registeredgateways' AND c.column_name = lower(prmSortColumn)), 'id');
BEGIN
    EXECUTE format($q$CREATE TEMP TABLE %I ON COMMIT DROP AS
        SELECT g.*, (SELECT coalesce(u.DisplayName, u.Username) FROM WebSecurity.tbRel_GatewaysAccounts ga
                     JOIN WebSecurity.tb_Accounts a ON a.AccountID = ga.AccountID JOIN WebSecurity.Users u ON u.ID = a.OwnerUserID
                     WHERE ga.GatewayID = g.ID ORDER BY ga.ID LIMIT 1) AS OwnerName
        FROM VelvonoWeb.tb_RegisteredGateways g
        WHERE ($1 IS NULL OR g.GatewayAliasName ILIKE '%%' || $1 || '%%') AND ($2 IS NULL OR g.GatewayCode ILIKE '%%' || $2 || '%%')
          AND ($3 IS NULL OR g.LastConnectedDT >= $3) AND ($4 IS NULL OR g.LastConnectedDT <= $4)
          AND ($5 IS NULL OR g.LastDisconnectedDT >= $5) AND ($6 IS NULL OR g.LastDisconnectedDT <= $6)
          AND ($7 IS NULL OR g.RegisterDT >= $7) AND ($8 IS NULL OR g.RegisterDT <= $8)
          AND ($9 IS NULL OR g.VersionNumber ILIKE '%%' || $9 || '%%') AND ($10 IS NULL OR coalesce(g.IsConnectedToWeb, false) = $10)
          AND ($11 IS NULL OR EXISTS (SELECT 1 FROM WebSecurity.tbRel_GatewaysAccounts ga JOIN WebSecurity.tb_Accounts a ON a.AccountID = ga.AccountID
                                      WHERE ga.GatewayID = g.ID AND a.AccountName ILIKE '%%' || $11 || '%%'))
          AND (($12 IS NULL AND $13 IS NULL) OR EXISTS (SELECT 1 FROM WebSecurity.tbRel_GatewaysAccounts ga
                JOIN WebSecurity.tbRel_UsersAccounts r ON r.AccountID = ga.AccountID AND r.IsActive JOIN WebSecurity.Users u ON u.ID = r.UserID
                WHERE ga.GatewayID = g.ID AND ($12 IS NULL OR u.Username ILIKE '%%' || $12 || '%%' OR u.Email ILIKE '%%' || $12 || '%%')
                  AND ($13 IS NULL OR u.ID = $13)))$q$, t)
    USING prmAliasName, prmGuid, prmLastConnection_From, prmLastConnection_To, prmLastDisconnect_From, prmLastDisconnect_To,
          prmLastRegistration_From, prmLastRegistration_To, prmVersionNumber, prmIsConnectedToWeb, prmAccountName, prmUsername, prmUserID;
    EXECUTE format('DECLARE %I CURSOR WITH HOLD FOR SELECT count(*) AS TotalRows FROM %I', t || '_count', t);
    ResultSetCursor := t || '_count';
    RETURN NEXT;
    EXECUTE format('DECLARE %I CURSOR WITH HOLD FOR SELECT * FROM %I ORDER BY %I %s, ID OFFSET %s LIMIT %s', t, t, sortColumn,
        CASE WHEN upper(prmSortDirection) = 'DESC' THEN 'DESC' ELSE 'ASC' END,
        greatest(coalesce(prmPageNumber, 1) - 1, 0) * coalesce(prmPageSize, 50), coalesce(prmPageSize, 50));
    ResultSetCursor := t;
    RETURN NEXT;
END $$;
