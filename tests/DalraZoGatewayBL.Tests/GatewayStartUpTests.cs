using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core;
using DalraZo.Helpers.Services;
using DalraZoCore.Tests;
using DalraZo.Helpers.MultiLnaguages;
using Velvono.Interfaces.Models;
using Xunit;

namespace DalraZo.GatewayBL.Tests
{
    /// <summary>
    /// The gateway as the web site starts it (InitializeGateway), its farm an AC2000 broiler at address 2 on the controller
    /// stand-in's serial line (socat pty) with its temperature curve (command 10), read through the classic engine.
    /// </summary>
    public sealed class StartedGateway : IDisposable
    {
        public const string GatewayName = "GATEWAY00002";
        public readonly ControllerLine Line = new ControllerLine();
        public readonly string CurveFile;
        public readonly clsMngIns_WebServerRequests_Gateway Gateway;

        // ten days of a UInt16 day and three Singles (vent, heat, cool), big endian
        public static byte[] Curve(float prmHeat)
        {
            var bytes = new List<byte>();
            foreach (float[] day in new[] { new float[] { 1, 30, prmHeat, 32 } }.Concat(Enumerable.Repeat(new float[4], 9)))
            {
                bytes.AddRange(Enumerable.Reverse(BitConverter.GetBytes((ushort)day[0])));
                for (int i = 1; i < 4; i++) bytes.AddRange(Enumerable.Reverse(BitConverter.GetBytes(day[i])));
            }
            return bytes.ToArray();
        }

        public static void WaitFor(Func<bool> prmCondition)
        {
            for (int i = 0; i < 600 && !prmCondition(); i++) Thread.Sleep(100);
        }

        public StartedGateway()
        {
            Line.AddUnit(2, "AC2000Broiler");
            CurveFile = Path.Combine(Line.Folder, "farm", "2", "10.bin");
            File.WriteAllBytes(CurveFile, Curve(28));
            clsMngStat_AppSettings.RuntimeMode = eRuntimeModes.Gateway;
            clsMngStat_AppSettings.IsConnectToWeb = false;
            clsMngStat_AppSettings.LorviNorPath = Path.GetTempPath();
            clsMngStat_AppSettings.GatewayDBFolder = Path.Combine(Line.Folder, "db");
            clsMngStat_AppSettings.RNBLWorkingFolder = Path.Combine(Line.Folder, "work");
            clsMngStat_AppSettings.CommunicatorServiceExeName = Path.Combine(Line.Folder, "no_communication_service.exe");
            clsMngStat_AppSettings.LogFileName = Path.Combine(Line.Folder, "gateway.txt");
            clsMngStat_AppSettings.MaxLogFileSizeInMegabytes = 5;
            clsMngStat_AppSettings.LogDetailsMode = "Normal";
            clsMngStat_AppSettings.ThreadSleepMilliseconds = 50;
            clsMngStat_AppSettings.MaxWaitForControllerToGetReadyInSeconds = 30;
            clsMngStat_AppSettings.MaxWaitForCommandDataRequestInSeconds = 30;
            clsMngStat_AppSettings.MaxWaitForSaveDataRequestInSeconds = 30;
            var log = new clsMngIns_Log();
            log.Init();
            clsRNBLAPI_Gateway.LogManagerObj = log;
            clsMngStat_GatewayDB.LoadDB();
            string languageFile = Path.Combine(Line.Folder, "MultiLanguage.csv");
            File.WriteAllText(languageFile, "MsgTag\tENGLISH\nAP_Web_Main_Screen_ScanForHousesStarted\tScan for houses started:\n");
            Gateway = new clsMngIns_WebServerRequests_Gateway("1.0.0.0", log, new clsHelperMngIng_MultiLanguage(languageFile, "ENGLISH"), null, new Dictionary<string, string>());
            clsSvc_RNBL_Gateway.ActivateGateway(new clsGatewayInfo() { GatewayName = GatewayName, GatewayAliasName = "North" });
            var settings = clsMngStat_GatewayDB.GatewayData.GatewayData_UserSettings;
            settings.ComPort = Line.HostPty;
            settings.Baudrate = 9600;
            settings.DicHousesToScan = new Dictionary<int, string>() { { 2, "" } };

            Gateway.InitializeGateway();
            WaitFor(() => clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber != null && clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber.ContainsKey(2));
        }

        public void Dispose()
        {
            Gateway.CloseSignalRConnection();
            Line.Dispose();
        }
    }

    public class GatewayStartUpTests : IClassFixture<StartedGateway>
    {
        private static readonly clsGatewayRequest<object> request = new clsGatewayRequest<object> { GatewayRequestMetadata = new clsGatewayRequestMetadata { UserAccessType = eAccessType.Admin } };
        private readonly StartedGateway started;

        public GatewayStartUpTests(StartedGateway prmStarted)
        {
            started = prmStarted;
        }

        [Fact]
        public void TheGatewayScansItsHouseAndAChangedCurveValueIsCheckedSavedAndReadBack()
        {
            Assert.IsType<RNBLEngine.clsRNBLEngine>(clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber[2]);
            // the classic engine cannot stop a scan
            Assert.Throws<NotSupportedException>(() => started.Gateway.CancelHouseScan());

            // a user's connection on the gateway, whose tables the gateway keeps for its later checks and saves
            started.Gateway.AddUserConnection(new clsUserConnection() { SignalrConnectionId = "t-1", FarmUser = new clsFarmUser() { UserName = "farmer", UserToken = "u-1" } });
            clsResponseError error;
            clsResponseCommandData data = clsSvc_RNBL_Gateway.GetCommandData(new GetTableCallArguments("r-1", "t-1", 2, 0, 10, 0, null, false), false, 1, false, null, out error, request);
            Assert.Equal("28", data.dsData.Tables["Data"].Rows[0]["Heat"].ToString());
            clsNumricMinMaxValueObject minMax = clsSvc_RNBL_Gateway.GetMinMaxValue(new GetMinMaxCallArguments("t-1", 2, 10, 0, 0, null, 0), "Heat", null, request);
            Assert.Equal(new[] { "0", "30" }, new[] { minMax.MinValue, minMax.MaxValue });
            clsResponseCommandData checkedData = clsSvc_RNBL_Gateway.CheckValidition(new CheckValidationCallArguments("t-1", 2, 10, "27.5", 0, 0, null, 0), "Heat", null, request);
            Assert.Equal("27.5", checkedData.dsData.Tables["Data"].Rows[0]["Heat"].ToString());

            var change = new clsSaveCommandDataGridChange() { RowNum = 0, FieldName = "Heat", FieldValue = "27.5" };
            clsResponseSaveData saved = clsSvc_RNBL_Gateway.SaveCommandData(new SaveCallArguments(null, "t-1", 2, 0, 10, null, 0), new Dictionary<string, clsSaveCommandDataGridChange>() { { "Heat", change } }, false, false, null, null, out error, request);

            Assert.True(saved.IsSucceed);
            Assert.Equal(StartedGateway.Curve(27.5f), File.ReadAllBytes(started.CurveFile));
            data = clsSvc_RNBL_Gateway.GetCommandData(new GetTableCallArguments("r-2", "t-1", 2, 0, 10, 0, null, false), false, 1, false, null, out error, request);
            Assert.Equal("27.5", data.dsData.Tables["Data"].Rows[0]["Heat"].ToString());
        }
    }
}
