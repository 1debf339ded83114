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

-- [VelvonoWeb].[AddLorviNorLogRecord]: one record of the updater's download and install steps (DalraZoCore's and DalraZoWebAppBL's AddLorviNorLogRecord).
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

-- The gateways registered at the web server (DalraZoWebAppBL reads GatewayCode; RegisterCombox adds by serial number, which is the
-- gateway's code). Columns unquoted: DalraZoWebAppBL names them in plain SQL text.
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

-- The event log ([VelvonoWeb].[tb_LogEvents]): the rows of the log's DB writer (clsMngIns_Log on the server, clsHelper_LogWriterDb),
-- one column per log field that the pages read or filter by, named as the log field (quoted); fields without a column are not kept.
DROP TABLE IF EXISTS VelvonoWeb.tb_LogEvents CASCADE;
CREATE TABLE VelvonoWeb.tb_LogEvents (
    "LogID" serial PRIMARY KEY,
    "TimeStamp" timestamp,
    "CreatedTimeStamp" timestamp,
    "ElapsedTimeInMilliseconds" float8,
    "MessageType" varchar(50),
    "ProcessName" varchar(200),
    "RuntimeMode" varchar(100),
    "InfoMessage" text,
    "LogMessage" text,
    "LogActionID" int,
    "LogActionType" varchar(200),
    "GatewayName" varchar(50),
    "UserName" varchar(100),
    "CommandID" varchar(50),
    "HouseNumber" varchar(20),
    "SpecificGatewayRequestID" varchar(100),
    "ExceptionAllString" text,
    "ExceptionMetaData" text
);

-- [VelvonoWeb].[GetLogEvents]: a page of the event log (DalraZoCore's clsMngStat_GatewayDB.GetLogEvents, DalraZoWebAppBL's GetLogEvents), as two
-- result sets: the number of matching rows, then the page's rows. LowLevelEventTypeIDs is the XML list of the log actions to
-- show (<Root><Item LowLevelEventTypeID="n"/></Root>); an empty text filter or date is no filter; a date comes as a
-- timestamp or as an empty text, hence its polymorphic type.
CREATE OR REPLACE FUNCTION VelvonoWeb.GetLogEvents(PageSize int, PageNumber int, SortDirection varchar, SortColumn varchar,
    GatewayName varchar, TimeStampFrom anyelement, TimeStampTo anycompatible, UserName varchar, CommandID varchar, LowLevelEventTypeIDs text)
RETURNS TABLE (ResultSetCursor refcursor) LANGUAGE plpgsql AS $$
DECLARE
    t text := 'r_' || md5(random()::text || clock_timestamp()::text);
    sortColumn text := coalesce((SELECT c.column_name FROM information_schema.columns c WHERE c.table_schema = 'velvonoweb'
        AND c.table_name = 'tb_logevents' AND lower(c.column_name) = lower(SortColumn)), 'TimeStamp');
BEGIN
    EXECUTE format($q$CREATE TEMP TABLE %I ON COMMIT DROP AS
        SELECT l.* FROM VelvonoWeb.tb_LogEvents l
        WHERE l."LogActionID" = ANY($1)
          AND ($2 IS NULL OR l."GatewayName" = $2) AND ($3 IS NULL OR l."UserName" = $3) AND ($4 IS NULL OR l."CommandID" = $4)
          AND ($5 IS NULL OR l."TimeStamp" >= $5) AND ($6 IS NULL OR l."TimeStamp" <= $6)$q$, t)
    USING (SELECT array_agg(x::text::int) FROM unnest(xpath('/Root/Item/@LowLevelEventTypeID', LowLevelEventTypeIDs::xml)) x),
          NULLIF(GatewayName, ''), NULLIF(UserName, ''), NULLIF(CommandID, ''),
          NULLIF(TimeStampFrom::text, '')::timestamp, NULLIF(TimeStampTo::text, '')::timestamp;
    EXECUTE format('DECLARE %I CURSOR WITH HOLD FOR SELECT count(*) AS TotalRows FROM %I', t || '_count', t);
    ResultSetCursor := t || '_count';
    RETURN NEXT;
    EXECUTE format('DECLARE %I CURSOR WITH HOLD FOR SELECT * FROM %I ORDER BY %I %s, "LogID" OFFSET %s LIMIT %s', t, t, sortColumn,
        CASE WHEN upper(SortDirection) = 'ASC' THEN 'ASC' ELSE 'DESC' END,
        greatest(coalesce(PageNumber, 1) - 1, 0) * coalesce(PageSize, 50), coalesce(PageSize, 50));
    ResultSetCursor := t;
    RETURN NEXT;
END $$;

-- [VelvonoWeb].[GetSpecificRequestEventLogs]: the log rows of one request from the central site (DalraZoCore's clsMngStat_GatewayDB).
CREATE OR REPLACE FUNCTION VelvonoWeb.GetSpecificRequestEventLogs(SignalR_Request_RequestID varchar)
RETURNS SETOF VelvonoWeb.tb_LogEvents LANGUAGE sql AS $$
    SELECT * FROM VelvonoWeb.tb_LogEvents l WHERE l."SpecificGatewayRequestID" = SignalR_Request_RequestID ORDER BY l."TimeStamp", l."LogID";
$$;
