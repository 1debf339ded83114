/*
 * Builds a reply describing a controller's live state. The second constructor copies growth day,
 * house mode, lock flag, siren state and room list from a clsControllerStatus, turns the two enums
 * into ints and stores the call's eRNBLResult as an int. The parameterless constructor leaves
 * every property at its default, so the caller fills them.
 */
using System;
using System.Collections.Generic;

using Velvono.Interfaces.Models;

namespace DalraZo.Contract
{
    public class clsControllerStatusResponse
    {
        public int HouseNumber { set; get; }

        public int RoomNumber { set; get; }

        public int GrowthDay { set; get; }

        public string GrowthTime { set; get; }

        public int HouseStatus { set; get; }

        public bool IsLocked { set; get; }

        public int SirenStatus { set; get; }

        public List<clsRoomStatus> Rooms { set; get; }

        public List<AlarmData> AlarmsMesseges { set; get; } 

        public int RNBLResult { set; get; }

        public clsControllerStatusResponse()
        {

        }

        /// <summary>
        /// When the status is null, only RNBLResult is set. HouseNumber, RoomNumber and
        /// AlarmsMesseges are never set by this constructor.
        /// </summary>
        public clsControllerStatusResponse(clsControllerStatus prmControllerStatus, eRNBLResult prmRNBLResult)
        {
            if (prmControllerStatus != null)
            {
                if (prmControllerStatus.ControllerDT.Year > 0)
                {
                    // Seconds are dropped and the time is shown on a 24-hour clock, so 14:05:37
                    // becomes "14:05". GrowthTime stays null when the year check fails.
                    DateTime dtTimeOnly = new DateTime(prmControllerStatus.ControllerDT.Year,prmControllerStatus.ControllerDT.Month,prmControllerStatus.ControllerDT.Day, 
                                                            prmControllerStatus.ControllerDT.Hour,prmControllerStatus.ControllerDT.Minute, 0);

                    GrowthTime = dtTimeOnly.ToString("HH:mm");
                }

                GrowthDay = prmControllerStatus.GrowthDay;

                HouseStatus = (int)prmControllerStatus.HouseMode;

                IsLocked = prmControllerStatus.IsLocked;

                SirenStatus = (int)prmControllerStatus.SirenStatus;

                // The same list instance is assigned, so later changes to the list show through
                // both objects.
                Rooms = prmControllerStatus.Rooms;
            }

            RNBLResult = (int)prmRNBLResult;
        }
    }
}
