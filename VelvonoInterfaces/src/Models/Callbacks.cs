/*
 * Delegates that hand back the outcome of requests such as search, table reads, saves, menu
 * layouts, site info, siren stop, controller status, send-to-all and communication tests. Each one
 * takes an eRNBLResult first, then the house, room or menu numbers the request concerned and a
 * payload such as a DataSet or a layout object. Seven of the ten also carry a RequestID string,
 * which lets a receiver pair a reply with the request that caused it.
 */
using System.Collections.Generic;
using System.Data;
namespace Velvono.Interfaces.Models
{
    public delegate void SearchCallback(eRNBLResult Result,clsScanedHouse HouseScaned);
    public delegate void GetTableCallback(eRNBLResult Result,int HouseNumber,int RoomNumber,int MenuID,string RequestID,DataSet TableData);
    public delegate void SaveCallback(eRNBLResult Result,int HouseNumber,int RoomNumber, int MenuID, string RequestID);
    public delegate void GetControllersMenusAndLayoutsCallback(eRNBLResult Result,Dictionary<int,clsControllerLayout> ControllersLayouts);
    public delegate void GetControllerMenuAndLayoutCallback(eRNBLResult Result,int HouseNumber,int RoomNumber, clsMenuItem Menu, string RequestID);
    public delegate void GetControllersSiteInfoCallback(eRNBLResult Result,string RequestID, DataSet ResultDataSet, Dictionary<int, clsHouseStatus> HousesStatus);
    public delegate void StopSirenCallback(eRNBLResult Result,int HouseNumber, int RoomNumber, string RequestID);
    public delegate void GetControllerStatusCallback(eRNBLResult Result ,int HouseNumber, int RoomNumber, string RequestID,clsControllerStatus ControllerStatus);
    public delegate void SendToAllCallback(eRNBLResult Result,int HouseNumber, int RoomNumber, int MenuID, string RequestID);
    /// <summary>
    /// Unlike most callbacks here, this one gives only a house number, with no room number or
    /// RequestID.
    /// </summary>
    public delegate void ComTestCallback(eRNBLResult Result,int HouseNumber, clsComTestResult ComTestResult);
}
