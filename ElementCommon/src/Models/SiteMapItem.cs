/*
 * Describes one house found on the site: its type, number, room numbers and device status, plus a
 * Controller for that address that is built on first use. Compare tells whether two items describe
 * the same house and room layout.
 */
using Element.Common.Models.Enums;
using System.Collections.Generic;

namespace Element.Common.Models
{
    public class SiteMapItem
    {
        public ControllerType HouseType { get; set; }

        public int HouseNumber { get; set; }

        public List<int> RoomNumbers { get; set; }

        public DeviceStatus deviceStatus{ get; set; }

        private Controller _Controller;

        /// <summary>The controller at this address, as the virtual table reports it.</summary>
        public Controller Controller
        {
            // Built on first read from the current values and then kept, so later changes to
            // HouseNumber or RoomNumbers do not reach it. Three rooms give NumberOfRooms 3, and a
            // null RoomNumbers gives 0.
            get => _Controller ?? (_Controller = new Controller { DeviceAddress = HouseNumber, DeviceModelType = (int)HouseType, DeviceStatus = deviceStatus, NumberOfRooms = RoomNumbers?.Count ?? 0 });
            set => _Controller = value;
        }

        public bool Compare(SiteMapItem comparable)
        {
            if(comparable != null)
            {
                if(comparable.HouseNumber == this.HouseNumber && comparable.HouseType == this.HouseType
                    && comparable.deviceStatus == this.deviceStatus)
                {
                    // Both lists must be non-empty and of equal length, so two items with no rooms
                    // never compare equal.
                    if(comparable.RoomNumbers.Count == this.RoomNumbers.Count
                        && comparable.RoomNumbers.Count != 0)
                    {
                        foreach(int i in comparable.RoomNumbers)
                        {
                            // Counts each value in both lists, so order does not matter but
                            // repeats must match: [1,2,2] equals [2,1,2] but not [1,1,2].
                            if (this.RoomNumbers.FindAll(x => x == i).Count != comparable.RoomNumbers.FindAll(x => x == i).Count)
                            {
                                return false;
                            }
                        }
                    }
                    else
                    {
                        return false;
                    }

                    return true;
                }
            }

            return false;
        }
    }
}
