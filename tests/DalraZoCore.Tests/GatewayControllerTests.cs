using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using Xunit;

namespace DalraZoCore.Tests
{
    /// <summary>The gateway's controller communication (clsRNBLAPI_Gateway) as the gateway program starts it, on Element controllers through RNBL Next.</summary>
    [Collection("ElementFarm")]
    public class GatewayControllerTests
    {
        private readonly ElementFarm _farm;

        public GatewayControllerTests(ElementFarm farm)
        {
            _farm = farm;
            _farm.StartGateway();
        }

        private static clsGatewayRequest<object> Request(eAccessType accessType)
        {
            return new clsGatewayRequest<object> { GatewayRequestMetadata = new clsGatewayRequestMetadata { UserAccessType = accessType } };
        }

        private static clsResponseCommandData GetSetpoints(eAccessType accessType)
        {
            return clsRNBLAPI_Gateway.GetCommandData(new GetTableCallArguments(null, "", 11, 0, ElementFarm.SetpointsMenu, 0, null, false), Request(accessType));
        }

        [Fact]
        public void InitControllerFindsTheHousesAndASavedSetPointIsReadBack()
        {
            Assert.Equal(eSystemStates.Ready, clsRNBLAPI_Gateway.ControllerStatus);
            Assert.IsType<RNBLNext.Interface.clsRNBLEngine>(clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber[11]);
            clsMenuItem menu = clsRNBLAPI_Gateway.GetMenu(new GetControllerMenuLayoutCallArguments(null, "", 11, 0, null), eAccessType.Admin);
            Assert.Contains(ElementFarm.SetpointsMenu, menu.SubMenus.Select(item => item.ID));

            clsResponseCommandData setpoints = GetSetpoints(eAccessType.Admin);
            Assert.Equal("22", setpoints.dsData.Tables["Data"].Rows[0]["TargetTemperature"]);
            setpoints.dsData.Tables["Data"].Rows[0]["TargetTemperature"] = "27";
            clsResponseSaveData saved = clsRNBLAPI_Gateway.SaveData(new SaveCallArguments(null, "", 11, 0, ElementFarm.SetpointsMenu, setpoints.dsData, 0, null), false, null, Request(eAccessType.Admin));

            Assert.Equal(eSaveCommndDataResult.Success, saved.SaveResult);
            Assert.Equal(new byte[] { 27, 0, 50, 0 }, File.ReadAllBytes(Path.Combine(_farm.Unit(11), ElementFarm.SetpointsFile + ".bin")));
            Assert.Equal("27", GetSetpoints(eAccessType.Admin).dsData.Tables["Data"].Rows[0]["TargetTemperature"]);
        }

        [Fact]
        public void AGuestIsDeniedTheControllersData()
        {
            clsResponseCommandData denied = GetSetpoints(eAccessType.Guest);

            Assert.Equal(eRNBLResult.API_ACCESS_DENIED.ToString(), denied.dsData.Tables[clsRNBLAPI.C_ResultTableName].Rows[0]["Result"]);
            Assert.False(denied.dsData.Tables.Contains("Data"));
        }
    }
}
