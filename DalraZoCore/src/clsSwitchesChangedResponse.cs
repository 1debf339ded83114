using Newtonsoft.Json;
using Velvono.Interfaces.Models;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace DalraZo.Core
{
    public class clsSwitchesChangedResponse
    {
        const int c_NumberOfSwitchesInGroup = 50;

        public List<List<clsSwitchInfo>> SwitchesGroups { get; set; }
        public int DefaultGroupIndex { get; set; }
        public bool IsAllExtesionsConfirmed { get; set; }

        private ConcurrentDictionary<int, clsSwitchInfo> dicConfirmedSwitches;

        public clsSwitchesChangedResponse()
        {
            DefaultGroupIndex = -1;
            SwitchesGroups = new List<List<clsSwitchInfo>>();
            dicConfirmedSwitches = new ConcurrentDictionary<int, clsSwitchInfo>();
        }

        /// <summary>
        /// Receive the switches from the server and splits them in to groups of 50.
        /// Switches already confirmed are marked as unchanged.
        /// </summary>
        /// <param name="prmSwitches">List of switches with changes (IsSwitchChange=true)</param>
        public void SetSwitchesStatus(List<clsSwitchInfo> prmSwitches = null)
        {
            DefaultGroupIndex = -1;// reset the value of DefaultGroupIndex
            IsAllExtesionsConfirmed = true;

            if (prmSwitches != null)
            {
                var switchesCopy = JsonConvert.DeserializeObject<List<clsSwitchInfo>>(JsonConvert.SerializeObject(prmSwitches));// Set a copy of the switses

                SwitchesGroups.Clear();

                bool isNew = true;
                int counter = 0;
                foreach (var switchInfo in switchesCopy)
                {
                    if (isNew)
                    {
                        SwitchesGroups.Add(new List<clsSwitchInfo>());
                        isNew = false;
                    }

                    SwitchesGroups[counter].Add(switchInfo);

                    if (switchInfo.IsSwitchChange && dicConfirmedSwitches.ContainsKey(switchInfo.SwitchNumber))
                    {
                        switchInfo.IsSwitchChange = false;
                    }

                    if (DefaultGroupIndex == -1 && switchInfo.IsSwitchChange)
                    {
                        DefaultGroupIndex = counter;
                        IsAllExtesionsConfirmed = false;
                    }

                    if (SwitchesGroups[counter].Count == c_NumberOfSwitchesInGroup)
                    {
                        counter++;
                        isNew = true;
                    }
                }
            }
            else
            {
                for (int i = 0; i < SwitchesGroups.Count; i++)
                {
                    foreach (var switchInfo in SwitchesGroups[i])
                    {
                        if (switchInfo.IsSwitchChange && dicConfirmedSwitches.ContainsKey(switchInfo.SwitchNumber))
                        {
                            switchInfo.IsSwitchChange = false;
                        }

                        if (DefaultGroupIndex == -1 && switchInfo.IsSwitchChange)
                        {
                            DefaultGroupIndex = i;
                            IsAllExtesionsConfirmed = false;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// When user finish viewing a switches list (every chunk consists of 50 switches)
        /// the user set it as "confirmed extension" and the method call this method to update the local caches of the response
        /// </summary>
        /// <param name="prmConfirmedExtesionIndex">The index of the ConfirmedExtesion</param>
        public void ConfirmSwitchesExtesion(int prmConfirmedExtesionIndex)
        {
            if (SwitchesGroups != null && prmConfirmedExtesionIndex > -1 && prmConfirmedExtesionIndex < SwitchesGroups.Count)
            {
                foreach (var switchInfo in SwitchesGroups[prmConfirmedExtesionIndex])
                {
                    if (switchInfo.IsSwitchChange)
                    {
                        switchInfo.IsSwitchChange = false;

                        dicConfirmedSwitches.AddOrUpdate(switchInfo.SwitchNumber, switchInfo, (key, oldValue) =>
                        {
                            return switchInfo;
                        });
                    }
                }

                SetSwitchesStatus();// Update the response status with the confirmed switches
            }
        }
    }
}
