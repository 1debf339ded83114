/*
 * Remembers, for each controller ID string, whether the device is SIMPLE or SUPER_CARD. Get and
 * Set first validate the ID. Get returns SIMPLE for an unknown ID and stores that default, so a
 * later Set overrides it.
 */
using System.Collections.Generic;

namespace ParserUIDLL
{
    // we need this class because we dont know which type of controller 
    // should be  simple or super card 
    public static class TypeCache
    {
        public enum DeviceType { SIMPLE, SUPER_CARD }

        /// <summary>
        /// Holds the number of DeviceType names, currently 2.
        /// </summary>
        readonly static int LengthOfType = System.Enum.GetNames(typeof(DeviceType)).Length;
        
        /// <summary>
        /// Also serves as the dictionary's initial capacity; it does not limit how many IDs can be
        /// stored.
        /// </summary>
        const int MaxControllerId = 50;
        readonly static Dictionary<string, DeviceType> Cache = new Dictionary<string, DeviceType>(MaxControllerId);
        static void CheckId(string controllerIdString)
        {
            // controllerId digits = IP.port.slot.stream.subsystem.lineListID.controllerId versionX
            string[] s = controllerIdString.Split(new char[] { '.' }, System.StringSplitOptions.RemoveEmptyEntries);

            for (int i = 0; i < s.Length; i++)
            {
                uint id = uint.Parse(s[i]);
                if (i == s.Length - 1 && id > MaxControllerId)
                {
                    throw new System.IndexOutOfRangeException("ControllerId = " + controllerIdString + " MaxControllerId  " + MaxControllerId);
                }
            }
        }
        public static DeviceType Get(string controllerIdString)
        {
            CheckId(controllerIdString);
           
            // Keys are compared as exact strings, so "1.2" and "01.2" are separate entries.
            if (!Cache.ContainsKey(controllerIdString))
               Cache[controllerIdString] = DeviceType.SIMPLE;
         
            return Cache[controllerIdString];
        }

        public static void Set(string controllerIdString, DeviceType type)
        {
            CheckId(controllerIdString);
            Cache[controllerIdString] = type;
        }

    }
}
