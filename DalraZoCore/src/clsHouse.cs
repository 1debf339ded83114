/*
 * Defines the view model for one house, or one room within it, and the parameters for a login
 * call. Building a house with its number seeds Data with fourteen empty indicator entries and an
 * empty controller type info. The parameterless constructor leaves both of these null.
 */
using System;
using System.Collections.Generic;
using Velvono.Interfaces.Models;
using DalraZo.Contract;

namespace DalraZo.Core
{
    public class clsHouse
    {
        #region Properties

        #region IDs

        public int HouseNumber { get; set; }
        public int RoomNumber { get; set; }
        public string HouseName { get; set; }

        #endregion

        #region Data members

        public List<clsRoomStatus> Rooms { get; set; }

        public string ControllerVersion { get; set; }
        public int GrowthDay { get; set; }
        public clsControllerDate ControllerDate { get; set; }

        public eConnectionStatus ConnectionStatus { get; set; }

        public Dictionary<string, clsResponseWebIndicatorData> Data { get; set; }

        public eHouseMode HouseMode { get; set; }

        public clsControllerTypeInfo HouseControllerTypeInfo { get; set; } 

        /// <summary>
        /// Asks the house workspace manager to classify the controller type, so the answer changes
        /// whenever HouseControllerTypeInfo changes.
        /// </summary>
        public Boolean IsPigsHouse
        {
            get
            {
                return clsMngIns_HouseWorkSpace.CheckIsPigsHouse(this.HouseControllerTypeInfo);
            }
        }

        #endregion         

        #region Calc
        
        /// <summary>
        /// Made from the house number; for example, house 3 gives "House3".
        /// </summary>
        public string FieldName
        {
            get
            {
                return "House" + HouseNumber; ;
            }
        }
        #endregion

        #endregion
        
        #region C'tor

        public clsHouse()
        {

        }

        /// <summary>
        /// Pre-creating every indicator key lets callers fill Data by name without checking first
        /// whether the key exists.
        /// </summary>
        public clsHouse(int prmHouseNumber)
        {
            HouseNumber = prmHouseNumber;
            Data = new Dictionary<string, clsResponseWebIndicatorData>();

            Data.Add("AvgBirdsWeight", new clsResponseWebIndicatorData());
            Data.Add("Mortality", new clsResponseWebIndicatorData());
            Data.Add("Livability", new clsResponseWebIndicatorData());
            Data.Add("Temperature", new clsResponseWebIndicatorData());
            Data.Add("Humidity", new clsResponseWebIndicatorData());
            Data.Add("CO2", new clsResponseWebIndicatorData());
            Data.Add("DailyWater", new clsResponseWebIndicatorData());
            Data.Add("DailyFeed", new clsResponseWebIndicatorData());
            Data.Add("DailyFCR", new clsResponseWebIndicatorData());
            Data.Add("Pressure", new clsResponseWebIndicatorData());
            Data.Add("VentLevel", new clsResponseWebIndicatorData());
            Data.Add("Heaters", new clsResponseWebIndicatorData());
            Data.Add("Silo", new clsResponseWebIndicatorData());
            Data.Add("Cycle", new clsResponseWebIndicatorData());

            HouseControllerTypeInfo = new clsControllerTypeInfo();
        }
        #endregion
    }

    /// <summary>
    /// Carries the credentials or token for a login, together with the resulting user.
    /// </summary>
    public class clsLoginParams
    {
        public string UserName { get; set; }
        public string UserToken { get; set; }
        public string Password { get; set; }
        public Boolean IsAutoLogin { get; set; }
        public clsFarmUser FarmUser { get; set; }

    }
}
