using System.Collections.Generic;
using System.IO;
using System.Linq;
using DalraZo.Contract;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core;
using Velvono.Interfaces.Models;
using Xunit;

namespace DalraZoCore.Tests
{
    /// <summary>
    /// The gateway's controller communication on the classic engine (RNBLEngine/ValbeTix), with no communication service: the controller
    /// stand-in on a serial line. The gateway keeps one engine of each kind, so the Element farm's scan comes first.
    /// </summary>
    [Collection("ElementFarm")]
    public class ClassicGatewayTests
    {
        public ClassicGatewayTests(ElementFarm farm)
        {
            farm.StartGateway();
        }

        [Fact]
        public void InitControllerFindsTheHouseOnTheLineAndItsMenuHidesLocalUsersFromAnAdmin()
        {
            using (var line = new ControllerLine())
            {
                // an AC2000 broiler (type 2, version 7.5.0) at address 2
                line.AddUnit(2, "AC2000Broiler");
                string work = Path.Combine(line.Folder, "work");
                clsMngStat_AppSettings.CommunicatorServiceExeName = Path.Combine(line.Folder, "no_communication_service.exe");
                clsMngStat_AppSettings.LogDetailsMode = "Normal";
                clsMngStat_AppSettings.ThreadSleepMilliseconds = 50;
                clsMngStat_AppSettings.MaxWaitForCommandDataRequestInSeconds = 30;
                clsMngStat_AppSettings.LogFileName = Path.Combine(line.Folder, "gateway.txt");
                clsRNBLAPI_Gateway.LogManagerObj = new clsMngIns_Log();
                clsRNBLAPI_Gateway.LogManagerObj.Init();

                clsRNBLAPI_Gateway.InitController("Farm", line.HostPty, work, work, work, work, work, work, work, work, work, work, 9600,
                    new Dictionary<int, string> { { 2, "" } }, eHouseType.Unknwon, false, new Dictionary<string, string>(), false);
                ElementFarm.WaitFor(() => clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber != null && clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber.ContainsKey(2));

                Assert.IsType<RNBLEngine.clsRNBLEngine>(clsRNBLAPI_Gateway.DicRNBLObjectsByHouseNumber[2]);
                clsMenuItem menu = clsRNBLAPI_Gateway.GetMenu(new GetControllerMenuLayoutCallArguments(null, "", 2, 0, null), eAccessType.Admin);
                clsMenuItem localUsers = menu.SubMenus.SelectMany(item => item.SubMenus).Single(item => item.ID == clsRNBLAPI.C_LocalUsersMenuID);
                Assert.Contains("menu-ignored", localUsers.lsMenuCss);
                clsMenuItem ownerMenu = clsRNBLAPI_Gateway.GetMenu(new GetControllerMenuLayoutCallArguments(null, "", 2, 0, null), eAccessType.ReadWrite);
                Assert.DoesNotContain("menu-ignored", ownerMenu.SubMenus.SelectMany(item => item.SubMenus).Single(item => item.ID == clsRNBLAPI.C_LocalUsersMenuID).lsMenuCss);
            }
        }
    }
}
