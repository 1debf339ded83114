-- Stands in for the SQL Server database of the DalraZo web application on this machine (PostgreSQL 15).
-- The project's ADO wrapper (clsHelperMngIns_AdoDataSet) calls a stored procedure here as the function of the
-- same name, with named arguments; names are unquoted, so [VelvonoWeb].[AddLorviNorLogRecord] finds
-- velvonoweb.addlorvinorlogrecord. Column names are quoted to keep the case the callers read them by.
-- Run again at will: it drops and creates what it holds.

CREATE SCHEMA IF NOT EXISTS VelvonoWeb;

DROP TABLE IF EXISTS VelvonoWeb.tb_LorviNorLog CASCADE;
CREATE TABLE VelvonoWeb.tb_LorviNorLog (
    "LogID" serial PRIMARY KEY,
    "SessionID" varchar(50),
    "GatewayCode" varchar(50),
    "ActionTypeID" int NOT NULL,
    "Version" varchar(50),
    "InstalledVersion" varchar(50),
    "ConnectedFromCountry" varchar(100),
    "CreatedTimeStamp" timestamp NOT NULL DEFAULT now()
);

-- [VelvonoWeb].[AddLorviNorLogRecord]: one record of the updater's download and install steps (040/044 AddLorviNorLogRecord).
CREATE OR REPLACE FUNCTION VelvonoWeb.AddLorviNorLogRecord(SessionID varchar, GatewayCode varchar, ActionTypeID int,
    Version varchar, InstalledVersion varchar, ConnectedFromCountry varchar)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO VelvonoWeb.tb_LorviNorLog ("SessionID", "GatewayCode", "ActionTypeID", "Version", "InstalledVersion", "ConnectedFromCountry")
    VALUES (SessionID, GatewayCode, ActionTypeID, Version, InstalledVersion, ConnectedFromCountry);
$$;

-- The imported log events (clsMngIns_ImportLog.SaveToDB and the log's DB writer).
DROP TABLE IF EXISTS VelvonoWeb.tb_Log;
CREATE TABLE VelvonoWeb.tb_Log (
    "LogID" serial PRIMARY KEY,
    "TimeStamp" timestamp,
    "MessageType" varchar(50),
    "ProcessName" varchar(200),
    "InfoMessage" text,
    "StepNumber" int
);

-- The gateways registered at the web server (044 reads GatewayCode; RegisterCombox adds by serial number, which is the
-- gateway's code). Columns unquoted: 044 names them in plain SQL text.
DROP TABLE IF EXISTS VelvonoWeb.tb_RegisteredGateways CASCADE;
CREATE TABLE VelvonoWeb.tb_RegisteredGateways (
    ID serial PRIMARY KEY,
    GatewayCode varchar(50) NOT NULL,
    SerialNumber varchar(50),
    GatewayAliasName varchar(100),
    RegisterDT timestamp DEFAULT now(),
    LastConnectedDT timestamp,
    LastDisconnectedDT timestamp,
    LastAliasNameChangeDT timestamp,
    VersionNumber varchar(50),
    RnblVersion varchar(50),
    GatewayType int,
    ActivationDT timestamp,
    Comments varchar(500),
    RegisteredByUserID int,
    IsActive boolean DEFAULT true,
    IsConnectedToWeb boolean,
    IsScanningFarmHouses boolean,
    IsHasTouch boolean,
    RegionCode varchar(50),
    RegionUrl varchar(200),
    ConnectedFromCountry varchar(100),
    TeamViewerID varchar(50),
    ConnectedUsersCount int,
    HousesCount int,
    DealerID int,
    ContactEmailAddress varchar(200),
    ContactPhoneNumber varchar(50),
    ContactAddress varchar(500)
);

-- VelvonoWeb.CheckIfGatewayIsRegistered: the registered gateways of a serial number, which is also the gateway's code (none: it may register).
CREATE OR REPLACE FUNCTION VelvonoWeb.CheckIfGatewayIsRegistered(prmSerialNumber varchar)
RETURNS TABLE ("GatewayID" int, "GatewayCode" varchar) LANGUAGE sql AS $$
    SELECT g.ID, g.GatewayCode FROM VelvonoWeb.tb_RegisteredGateways g
    WHERE g.SerialNumber = prmSerialNumber OR g.GatewayCode = prmSerialNumber;
$$;
