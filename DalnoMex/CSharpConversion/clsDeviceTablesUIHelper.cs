/*
 * Tracks which hardware channels are assigned to which device group and device number for a table
 * UI. The group data is deep-copied at construction. AssignChannel and UnAssignChannel then keep
 * four structures in step: the per-channel rows, each group's selected numbers, each group's
 * available numbers, and the unassigned channels with their row numbers.
 * AssignChannelAndGetNextDeviceNumber and ReplaceChannelDeviceNumber first snapshot that state
 * into the clone fields. Setting IsRollbackDevices makes the next
 * AssignChannelAndGetNextDeviceNumber restore that snapshot, and IsAfterSave makes it take a fresh
 * one from the current state.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace DalnoMex
{
    public class clsDeviceTablesUIHelper
    {
        /// <summary>
        /// Negative codes returned in place of a device number by
        /// AssignChannelAndGetNextDeviceNumber and ReplaceChannelDeviceNumber; NO_ERROR means
        /// nothing needed changing or the replacement succeeded.
        /// </summary>
        private enum ValidationError
        {
            NO_ERROR = -1,
            NO_FREE_NUMBER_AVAILABLE = -2,
            MAX_NUMBER_OF_GROUP_VIOLATION = -3,
            SELECTED_NUMBER_ALREADY_OCCUPIED = -4
        }

        // main dictionary of selected channels
        private readonly SortedList<short, RowStruct> m_listStructRow = new SortedList<short, RowStruct>();

        // dictionary for all groups
        private Dictionary<string, GroupDataForDisplay> m_listGroupsData;

        // clones dictionaries for switching betve hardware and saved config files
        private readonly SortedList<short, RowStruct> m_listStructRowClone = new SortedList<short, RowStruct>();
        /// <summary>
        /// Snapshot of each group's data with its own copy of the available-number list, filled by
        /// CloneData while empty and copied back by RollbackDevicesData.
        /// </summary>
        private readonly Dictionary<string, GroupDataForDisplay> m_listGroupsDataClone = new Dictionary<string, GroupDataForDisplay>();

        // dictionaries for assigned device numbers
        public SortedList<string, SortedSet<short>> m_listIntNumbersSelected = new SortedList<string, SortedSet<short>>();
        private readonly SortedList<string, SortedSet<short>> m_listIntNumbersSelectedClone = new SortedList<string, SortedSet<short>>();

        // dictionaries for unassign channels
        private readonly SortedList<short, short> m_listIntUnAssignChannels = new SortedList<short, short>();
        /// <summary>
        /// The unassigned map goes from channel number to that channel's table row number; this
        /// clone is the snapshot of it taken by CloneData.
        /// </summary>
        private readonly SortedList<short, short> m_listIntUnAssignChannelsClone = new SortedList<short, short>();

        // dictionaries for free channels
        private readonly SortedSet<short> m_listIntFreedChannels = new SortedSet<short>();
        /// <summary>
        /// Freed channels are those assigned with FromConfig and later unassigned;
        /// SelectedDeviceIDByChannel reports NONE_DEVICE_ID for them.
        /// </summary>
        private readonly SortedSet<short> m_listIntFreedChannelsClone = new SortedSet<short>();
        /// <summary>
        /// Channels assigned with FromConfig set; it is only ever added to here, and it is neither
        /// cloned nor restored, so it survives rollbacks.
        /// </summary>
        private readonly SortedSet<short> m_listIntOriginalAssignChannels = new SortedSet<short>();
        
        // other params
        private readonly DeviceIOType m_enumIOType;
        private Lang m_enumLanguageForDisplay;
        /// <summary>
        /// Returned by SelectedDeviceIDByChannel for freed channels, to tell them apart from
        /// never-assigned channels, which get 0.
        /// </summary>
        private readonly int NONE_DEVICE_ID;
        private short m_intExtansionFirstChannelNumber;
        private bool m_boolIsRollbackDevices;
        private bool m_boolIsAfterSave;
        /// <summary>
        /// Set once the row and selected-number snapshots exist, so CloneData doesn't overwrite
        /// them until UpdateDevicesDataAfterSave clears it; the other clones use an empty check
        /// instead.
        /// </summary>
        private bool m_boolIsStructRowCloned;

        /// <summary>
        /// One assigned channel: its group key and display name, the chosen device number, its
        /// table row and the DeviceID built from them.
        /// </summary>
        private class RowStruct
        {
            public short ChannelNumber;
            public short SelectedDeviceNumber;
            public string DisplayedGroupName;
            public DeviceID DeviceID;
            public string KeyName;
            public int RowNumber;
            /// <summary>
            /// DeviceID keeps the device number zero-based, so a selected number of 3 is stored as
            /// 2, and UnAssignChannel adds the 1 back; the group ID is narrowed to a byte.
            /// </summary>
            public void SetDeviceID(short GroupID, DeviceIOType IOType)
            {
                DeviceID.GroupID = (byte)GroupID;
                DeviceID.IOType = IOType;
                DeviceID.DeviceNumber = (short)(SelectedDeviceNumber - 1);
            }
        }

        /// <summary>
        /// Scratch row reused by several methods; AssignChannel and ReplaceChannelDeviceNumber put
        /// a new object here before storing it, so rows already stored are not overwritten.
        /// </summary>
        private RowStruct m_objRowData;

        public List<string> AllGroupsName
        {
            get; set;
        }
        public bool IsRollbackDevices
        {
            get { return m_boolIsRollbackDevices; }
            set { m_boolIsRollbackDevices = value; }
        }
        public bool IsAfterSave
        {
            get { return m_boolIsAfterSave; }
            set { m_boolIsAfterSave = value; }
        }

        /// <summary>
        /// Copies the group data first, so assignments never alter the caller's group lists. Every
        /// channel from FirstExistChannel to LastExistChannel starts unassigned, with row numbers
        /// counting from 0: channels 3 to 5 give 3→0, 4→1, 5→2.
        /// </summary>
        public clsDeviceTablesUIHelper(Dictionary<string, GroupDataForDisplay> GroupsData, DeviceIOType IOType, Lang LanguageForDisplay, int NoneDeviceID, int FirstExistChannel, int LastExistChannel)
        {
            // need to copy before to unlink object
            CopyGroupDataForDisplay(GroupsData);

            // load main params
            m_enumIOType = IOType;
            short i = 1;
            int n = 0;
            m_enumLanguageForDisplay = LanguageForDisplay;

            // get all groups name
            AllGroupsName = m_listGroupsData.Values.OrderBy(x => x.GroupID).Select(x => x.GroupKeyName).ToList();

            // init unassign channels instances
            n = 0;
            // When LastExistChannel is below FirstExistChannel the loop doesn't run and no channel
            // starts unassigned.
            for (int k = FirstExistChannel; k <= LastExistChannel; k++)
            {
                m_listIntUnAssignChannels.Add((short)k, (short)n);
                n += 1;
            }
            NONE_DEVICE_ID = NoneDeviceID;
        }

        /// <summary>
        /// Builds new GroupDataForDisplay objects and copies the available-number and language-name
        /// lists element by element, so later Remove, Add and Sort calls on the available numbers
        /// act on this helper's copy only.
        /// </summary>
        private void CopyGroupDataForDisplay(Dictionary<string, GroupDataForDisplay> GroupsData)
        {
            GroupDataForDisplay tmpObj = null;
            m_listGroupsData = new Dictionary<string, GroupDataForDisplay>();
            foreach (var itm in GroupsData)
            {
                tmpObj = new GroupDataForDisplay();
                tmpObj.GroupAvialableNumbersForConnect.AddRange(itm.Value.GroupAvialableNumbersForConnect);
                tmpObj.GroupID = itm.Value.GroupID;
                tmpObj.GroupKeyName = itm.Value.GroupKeyName;
                tmpObj.GroupLangaugeNames.AddRange(itm.Value.GroupLangaugeNames);
                tmpObj.GroupMaxDevices = itm.Value.GroupMaxDevices;
                m_listGroupsData.Add(itm.Key, tmpObj);
            }
        }

        /// <summary>
        /// Records a channel as using DeviceNumber in GroupName and updates every structure to
        /// match. GroupName must be a key of the group data, or the indexer throws. The channel
        /// must not be assigned already, since SortedList.Add throws on a duplicate key;
        /// AssignChannelAndGetNextDeviceNumber calls UnAssignChannel first for that reason.
        /// FromConfig marks the channel as loaded, so a later unassign lists it as freed.
        /// </summary>
        public void AssignChannel(int Channel, string GroupName, short DeviceNumber, short RowNumber, bool FromConfig = false)
        {
            m_objRowData = new RowStruct();

            // Add used device No. to the used No.
            if (m_listIntNumbersSelected.ContainsKey(GroupName))
            { m_listIntNumbersSelected[GroupName].Add(DeviceNumber); }
            else
            { m_listIntNumbersSelected.Add(GroupName, new SortedSet<short>(new short[] { DeviceNumber })); }

            // Remove from available No.
            m_listGroupsData[GroupName].GroupAvialableNumbersForConnect.Remove(DeviceNumber);

            // display group name
            byte displayLang = (byte)m_enumLanguageForDisplay;
            // Falls back to the KEY language entry when the display language's index is past the
            // end of the names list, e.g. index 2 with only two names; an empty name then falls
            // back to entry 0. GetGroupDisplayName applies the same rule, and the two must agree
            // for display-name lookups to find this group.
            if (m_listGroupsData[GroupName].GroupLangaugeNames.Count <= displayLang)
            {
                displayLang = (byte)Lang.KEY;
            }
            m_objRowData.DisplayedGroupName = m_listGroupsData[GroupName].GroupLangaugeNames[displayLang];
            if (string.IsNullOrEmpty(m_objRowData.DisplayedGroupName))
            {
                m_objRowData.DisplayedGroupName = m_listGroupsData[GroupName].GroupLangaugeNames[0];
            }
            // data for struct
            m_objRowData.KeyName = GroupName;
            m_objRowData.ChannelNumber = (short)Channel;
            m_objRowData.RowNumber = RowNumber;
            m_objRowData.SelectedDeviceNumber = DeviceNumber;
            // Must follow setting SelectedDeviceNumber, because SetDeviceID derives the zero-based
            // number from it.
            m_objRowData.SetDeviceID(m_listGroupsData[GroupName].GroupID, m_enumIOType);
            // store struct to main dictionary
            m_listStructRow.Add((short)Channel, m_objRowData);

            // delete the channel from unassign dictionary
            m_listIntUnAssignChannels.Remove((short)Channel);

            // add the channel to the original assign dictionary in the mode of load and not Rollback 
            if (FromConfig)
                m_listIntOriginalAssignChannels.Add((short)Channel);
        }

        /// <summary>
        /// Reverses AssignChannel. The device number, recovered from the zero-based DeviceID by
        /// adding 1, leaves the selected set and goes back to the group's available list, which is
        /// re-sorted so that its first element is the lowest free number. The channel returns to
        /// the unassigned map with its stored row number. Returns false and changes nothing when
        /// the channel isn't assigned.
        /// </summary>
        public bool UnAssignChannel(short Channel)
        {
            string Group = null;
            short DeviceNumber = 0;
            if (m_listStructRow.ContainsKey(Channel))
            {
                Group = m_listStructRow[Channel].KeyName;
                DeviceNumber = (short)(m_listStructRow[Channel].DeviceID.DeviceNumber + 1);
                m_listGroupsData[Group].GroupAvialableNumbersForConnect.Add(DeviceNumber);
                m_listGroupsData[Group].GroupAvialableNumbersForConnect.Sort();
                m_listIntNumbersSelected[Group].Remove(DeviceNumber);
                // add unassign channel
                m_listIntUnAssignChannels.Add(Channel, (short)m_listStructRow[Channel].RowNumber);
                // if this channel was originally assigned
                if (m_listIntOriginalAssignChannels.Contains(Channel))
                    m_listIntFreedChannels.Add(Channel);
                // delete assigned channel
                m_listStructRow.Remove(Channel);
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Assigns RequestedChannel to the group shown as DisplayedGroupName, using that group's
        /// first available number, and returns that number. If the channel already shows that
        /// group, nothing changes and NO_ERROR (-1) is returned. If the group has no free number,
        /// NO_FREE_NUMBER_AVAILABLE (-2) is returned before anything changes. Otherwise a channel
        /// assigned to another group is unassigned first, which frees its old number.
        /// </summary>
        public short AssignChannelAndGetNextDeviceNumber(short RequestedChannel, string DisplayedGroupName, int RowNumber)
        {
            short deviceID = 0;
            string groupKeyName = null;

            // Ensures a snapshot exists before UpdateData runs, since RollbackDevicesData only
            // restores from clones that are filled; CloneData is a no-op for parts already
            // snapshotted.
            CloneData();
            UpdateData();

            // if the the channel is already configured
            if (m_listStructRow.ContainsKey(RequestedChannel))
            {
                // The stored key is kept only when it equals DisplayedGroupName; otherwise the
                // check below replaces it with the key looked up by display name, so the requested
                // group is used, not the channel's current one.
                groupKeyName = m_listStructRow[RequestedChannel].KeyName;
            }
            else
            {
                groupKeyName = GetGroupKeyNameByGroupDisplayName(DisplayedGroupName);
            }
            // get group key by group display name
            if (groupKeyName != DisplayedGroupName)
            {
                groupKeyName = GetGroupKeyNameByGroupDisplayName(DisplayedGroupName);
            }

            // there is no available number for that group
            if (m_listGroupsData[groupKeyName].GroupAvialableNumbersForConnect.Count == 0 && !(ChannelInuse(RequestedChannel) && m_listStructRow[RequestedChannel].DisplayedGroupName == DisplayedGroupName))
            {
                // A full group is not an error when the channel already shows that group, because
                // that case returns NO_ERROR below without needing a free number.
                return (short)ValidationError.NO_FREE_NUMBER_AVAILABLE;
            }

            // if assigned channel
            if (ChannelInuse(RequestedChannel) == true)
            {
                // get assigned data
                m_objRowData = m_listStructRow[RequestedChannel];
                // if same group
                if (m_objRowData.DisplayedGroupName == DisplayedGroupName)
                {
                    // nothing to change
                    return (short)ValidationError.NO_ERROR;
                }
                // If different, unassign which was set
                UnAssignChannel(RequestedChannel);
            }
            // get next available device number
            deviceID = GetGroupNextAvailableDeviceNumber(groupKeyName);
            // assign the channel
            AssignChannel(RequestedChannel, groupKeyName, deviceID, (short)RowNumber);
            // The number was read before AssignChannel removed it from the group's available list.
            return deviceID;
        }

        /// <summary>
        /// Takes the snapshot that RollbackDevicesData restores. The row and selected-number clones
        /// are taken once, until UpdateDevicesDataAfterSave resets the flag. The unassigned, freed
        /// and group clones are refilled whenever they are empty, so a map that is empty at one
        /// call is cloned again at a later one. Row clones hold the same RowStruct objects as the
        /// live list, while number sets and available lists are copied, so Add and Remove on the
        /// live ones leave the snapshot intact.
        /// </summary>
        private void CloneData()
        {
            // clones dictionaries for Stored config
            if (!m_boolIsStructRowCloned)
            {
                foreach (var itm in m_listStructRow)
                {
                    m_listStructRowClone.Add(itm.Key, itm.Value);
                }
                foreach (var itm in m_listIntNumbersSelected)
                {
                    m_listIntNumbersSelectedClone.Add(itm.Key, new SortedSet<short>(itm.Value));
                }
                m_boolIsStructRowCloned = true;
            }
            if (m_listIntFreedChannelsClone.Count == 0)
            {
                foreach (var itm in m_listIntFreedChannels)
                {
                    m_listIntFreedChannelsClone.Add(itm);
                }
            }
            if (m_listIntUnAssignChannelsClone.Count == 0)
            {
                foreach (var itm in m_listIntUnAssignChannels)
                {
                    m_listIntUnAssignChannelsClone.Add(itm.Key, itm.Value);
                }
            }
            if (m_listGroupsDataClone.Count == 0)
            {

                GroupDataForDisplay tmpObj = null;
                foreach (var itm in m_listGroupsData)
                {
                    tmpObj = new GroupDataForDisplay();
                    tmpObj.GroupID = itm.Value.GroupID;
                    tmpObj.GroupKeyName = itm.Value.GroupKeyName;
                    // Language names are shared with the live object rather than copied; only the
                    // available numbers change during assignment.
                    tmpObj.GroupLangaugeNames = itm.Value.GroupLangaugeNames;
                    tmpObj.GroupMaxDevices = itm.Value.GroupMaxDevices;
                    tmpObj.GroupAvialableNumbersForConnect = new List<short>(itm.Value.GroupAvialableNumbersForConnect.ToArray());
                    m_listGroupsDataClone.Add(itm.Key, tmpObj);
                }
            }


        }

        /// <summary>
        /// When both flags are set, the rollback runs first and the after-save snapshot is then
        /// taken from the restored state.
        /// </summary>
        private void UpdateData()
        {
            // update Rollback data
            if (IsRollbackDevices)
            {
                RollbackDevicesData();
            }

            // update After Save data
            if (IsAfterSave)
            {
                UpdateDevicesDataAfterSave();
            }
        }

        /// <summary>
        /// Copies each filled clone back into the live structures. The clones stay in place, and
        /// the group data is rebuilt with new available lists, so the same snapshot can be restored
        /// again by a later rollback. An empty clone leaves its live structure as it is; for
        /// example, freed channels added since a snapshot that had none are kept.
        /// </summary>
        private void RollbackDevicesData()
        {
            // return data clone to original dictionaries
            if (m_boolIsStructRowCloned)
            {
                m_listStructRow.Clear();
                foreach (var itm in m_listStructRowClone)
                {
                    m_listStructRow.Add(itm.Key, itm.Value);
                }
                m_listIntNumbersSelected.Clear();
                foreach (var itm in m_listIntNumbersSelectedClone)
                {
                    m_listIntNumbersSelected.Add(itm.Key, new SortedSet<short>(itm.Value));
                }
            }
            if (m_listIntUnAssignChannelsClone.Count > 0)
            {
                m_listIntUnAssignChannels.Clear();
                foreach (var itm in m_listIntUnAssignChannelsClone)
                {
                    m_listIntUnAssignChannels.Add(itm.Key, itm.Value);
                }
            }
            if (m_listIntFreedChannelsClone.Count > 0)
            {
                m_listIntFreedChannels.Clear();
                foreach (var itm in m_listIntFreedChannelsClone)
                {
                    m_listIntFreedChannels.Add(itm);
                }
            }
            if (m_listGroupsDataClone.Count > 0)
            {
                m_listGroupsData.Clear();
                GroupDataForDisplay tmpObj = null;
                foreach (var itm in m_listGroupsDataClone)
                {
                    tmpObj = new GroupDataForDisplay();
                    tmpObj.GroupID = itm.Value.GroupID;
                    tmpObj.GroupKeyName = itm.Value.GroupKeyName;
                    tmpObj.GroupLangaugeNames = itm.Value.GroupLangaugeNames;
                    tmpObj.GroupMaxDevices = itm.Value.GroupMaxDevices;
                    tmpObj.GroupAvialableNumbersForConnect = new List<short>(itm.Value.GroupAvialableNumbersForConnect.ToArray());
                    m_listGroupsData.Add(itm.Key, tmpObj);
                }
            }

            // This flag should be false after finishing Rollback
            IsRollbackDevices = false;
        }

        /// <summary>
        /// Makes the current state the new baseline: all clones are cleared and the clone flag is
        /// reset, so the CloneData call at the end copies the live structures afresh. IsAfterSave
        /// is cleared so the next UpdateData doesn't repeat this.
        /// </summary>
        private void UpdateDevicesDataAfterSave()
        {
            // clear clone data
            m_listStructRowClone.Clear();
            m_listIntUnAssignChannelsClone.Clear();
            m_listIntFreedChannelsClone.Clear();
            m_listGroupsDataClone.Clear();
            m_listIntNumbersSelectedClone.Clear();
            m_boolIsStructRowCloned = false;
            // This flag should be false after finishing UpdateDevicesDataAfterSave
            IsAfterSave = false;
            CloneData();
        }

        /// <summary>
        /// Changes an assigned channel's device number to NewDeviceNumber, parsed with
        /// Convert.ToInt16, which throws FormatException on non-numeric text; Channel must be
        /// assigned or the indexer throws. Returns SELECTED_NUMBER_ALREADY_OCCUPIED (-4) if the
        /// group already uses the number, including the channel's own, or
        /// MAX_NUMBER_OF_GROUP_VIOLATION (-3) above GroupMaxDevices, changing nothing. On success
        /// old 2 and new 5 turn selected {2} into {5} and available [1,3,5] into [1,2,3].
        /// </summary>
        public short ReplaceChannelDeviceNumber(short Channel, string NewDeviceNumber)
        {
            m_objRowData = m_listStructRow[Channel];
            // if selected number is already occupied
            if (m_listIntNumbersSelected[m_objRowData.KeyName].Contains(Convert.ToInt16(NewDeviceNumber)))
            {
                return (short)ValidationError.SELECTED_NUMBER_ALREADY_OCCUPIED;
            }
            if (DeviceNumberOfGroupIsAvailable(m_objRowData.KeyName, Convert.ToInt16(NewDeviceNumber)) == false)
            {
                return (short)ValidationError.SELECTED_NUMBER_ALREADY_OCCUPIED;
            }
            // if selected number violate the max. number of the group
            if (m_listGroupsData[m_objRowData.KeyName].GroupMaxDevices < Convert.ToInt16(NewDeviceNumber))
            {
                return (short)ValidationError.MAX_NUMBER_OF_GROUP_VIOLATION;
            }

            // The snapshot is taken only after validation, so a rejected number leaves the clones
            // untouched.
            CloneData();

            m_listStructRow.Remove(Channel);
            // A new RowStruct replaces the stored one, so the object the row clone may still hold
            // keeps its old SelectedDeviceNumber for a rollback.
            m_objRowData = new RowStruct { ChannelNumber = m_objRowData.ChannelNumber, SelectedDeviceNumber = m_objRowData.SelectedDeviceNumber, DisplayedGroupName = m_objRowData.DisplayedGroupName, DeviceID = m_objRowData.DeviceID, KeyName = m_objRowData.KeyName, RowNumber = m_objRowData.RowNumber };

            m_listIntNumbersSelected[m_objRowData.KeyName].Add(Convert.ToInt16(NewDeviceNumber));
            m_listIntNumbersSelected[m_objRowData.KeyName].Remove(m_objRowData.SelectedDeviceNumber);

            m_listGroupsData[m_objRowData.KeyName].GroupAvialableNumbersForConnect.Remove(Convert.ToInt16(NewDeviceNumber));
            m_listGroupsData[m_objRowData.KeyName].GroupAvialableNumbersForConnect.Add(m_objRowData.SelectedDeviceNumber);
            m_listGroupsData[m_objRowData.KeyName].GroupAvialableNumbersForConnect.Sort();

            m_objRowData.SelectedDeviceNumber = Convert.ToInt16(NewDeviceNumber);
            // Rebuilds the DeviceID from the new number with the row's existing group and IO type,
            // storing 5 as 4.
            m_objRowData.SetDeviceID(m_objRowData.DeviceID.GroupID, m_objRowData.DeviceID.IOType);

            m_listStructRow.Add(Channel, m_objRowData);

            return (short)ValidationError.NO_ERROR;

        }

        /// <summary>
        /// Returns element 0 of the group's available list, which is re-sorted whenever a number is
        /// returned to it. Throws ArgumentOutOfRangeException on an empty list, a case
        /// AssignChannelAndGetNextDeviceNumber checks for before calling it.
        /// </summary>
        public short GetGroupNextAvailableDeviceNumber(string GroupName)
        {
            return m_listGroupsData[GroupName].GroupAvialableNumbersForConnect[0];
        }

        public bool ChannelInuse(short Channel)
        {
            return m_listStructRow.Keys.Contains(Channel);
        }

        public short GroupMaxDevices(string GroupName)
        {
            return m_listGroupsData[GroupName].GroupMaxDevices;
        }

        /// <summary>
        /// Finds the group through the channel's row, so the channel must be assigned.
        /// </summary>
        public short GroupMaxDevices(short Channel)
        {
            return m_listGroupsData[m_listStructRow[Channel].KeyName].GroupMaxDevices;
        }

        public string SelectedGroupNameByChennel(short Channel)
        {
            return m_listStructRow[Channel].DisplayedGroupName;
        }

        public short SelectedDeviceNumberByChannel(short Channel)
        {
            return m_listStructRow[Channel].SelectedDeviceNumber;
        }

        /// <summary>
        /// An assigned channel gives its DeviceID value, a freed channel (loaded from config and
        /// since unassigned) gives NONE_DEVICE_ID, and any other channel gives 0.
        /// </summary>
        public int SelectedDeviceIDByChannel(short Channel)
        {
            // if the channel is connected
            if (m_listStructRow.ContainsKey(Channel))
            {
                return m_listStructRow[Channel].DeviceID.DeviceID_Renamed;
            }
            else
            {
                if (m_listIntFreedChannels.Contains(Channel))
                {
                    return NONE_DEVICE_ID;
                }
                {
                    return 0;
                }
            }
        }

        public byte SelectedRelayNCValueByChannel(short Channel)
        {
            return 0;
        }

        public short NumberOfConnectedChannels()
        {
            return (short)m_listStructRow.Count;
        }

        public SortedSet<short> ConnectedChannels()
        {
            // A new set, so callers can change it without touching the row list.
            return new SortedSet<short>(m_listStructRow.Keys);
        }

        /// <summary>
        /// Index is a position in the ascending order of assigned channels, from 0 to
        /// NumberOfConnectedChannels() - 1; with channels 4, 7 and 9 assigned, Index 1 gives 7.
        /// </summary>
        public short Channel(short Index)
        {
            return m_listStructRow.Keys[Index];
        }

        public short ChannelRowNumber(short Channel)
        {
            return (short)m_listStructRow[Channel].RowNumber;
        }

        /// <summary>
        /// True when the group has no selected set yet or its set lacks the number; neither the
        /// available list nor GroupMaxDevices is consulted.
        /// </summary>
        public bool DeviceNumberOfGroupIsAvailable(string GroupName, short DeviceNumber)
        {
            // if the group isn't listed to be used
            if (!m_listIntNumbersSelected.ContainsKey(GroupName))
            {
                return true;
            }
            else
            {
                // if the device number isn't listed in the group
                if (!m_listIntNumbersSelected[GroupName].Contains(DeviceNumber))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Linear search for the first group whose display name, computed with the same language
        /// fallback as AssignChannel, equals GroupDisplayName; returns an empty string when no
        /// group matches.
        /// </summary>
        private string GetGroupKeyNameByGroupDisplayName(string GroupDisplayName)
        {
            GroupDataForDisplay tmp = m_listGroupsData.Values.FirstOrDefault(x => GetGroupDisplayName(x) == GroupDisplayName);
            if (tmp == null)
            {
                return "";
            }
            return tmp.GroupKeyName;
        }

        private string GetGroupDisplayName(GroupDataForDisplay Group)
        {
            byte displayLang = (byte)m_enumLanguageForDisplay;
            if (Group.GroupLangaugeNames.Count <= displayLang)
            {
                displayLang = (byte)Lang.KEY;
            }
            string name = Group.GroupLangaugeNames[displayLang];
            if (string.IsNullOrEmpty(name))
            {
                name = Group.GroupLangaugeNames[0];
            }
            return name;
        }

        public SortedSet<short> GetUnAssignChannels()
        {
            return new SortedSet<short>(m_listIntUnAssignChannels.Keys);
        }

        /// <summary>
        /// Throws KeyNotFoundException for an assigned channel. For a channel unassigned since
        /// construction, the value is its offset from FirstExistChannel; otherwise it is the row
        /// stored when the channel was assigned.
        /// </summary>
        public short GetUnAssignChannelRowNumber(short channel)
        {
            return m_listIntUnAssignChannels[channel];
        }
    }
}
