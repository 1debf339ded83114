/*
 * Stores active controllers by house number, holds separate collections for failed controllers and
 * layouts, and builds a site summary from the active controllers only.
 */
using System;
using System.Collections.Generic;

using Element.Common;
using Element.Common.Models;
using Element.Common.Interfaces;

namespace Element.RNBLNext.Services
{
    public class ControllerManager : IControllerManager
    {
        public ControllerDictionary Controllers { get; } = new ControllerDictionary();

        public ControllerDictionary FailedControllers { get; } = new ControllerDictionary();

        public Dictionary<int, ControllerLayout> ControllerLayoutDict { get; } = new Dictionary<int, ControllerLayout>();

        public Controller GetController(int houseNumber)
        {
            Controller controller;
            Controllers.TryGetValue(houseNumber, out controller);
            return controller;
        }

        /// <summary>
        /// Passing null removes the house number's entry rather than storing a null controller.
        /// </summary>
        public void SetController(int houseNumber, Controller controller)
        {
            if (controller == null)
                Controllers.Remove(houseNumber);
            else
                Controllers[houseNumber] = controller;
        }

        public SiteControllerInfoResponse GetSiteControllerInfo()
        {
            SiteControllerInfo siteControllerInfo = new SiteControllerInfo(Controllers);
            return siteControllerInfo.GetSiteControllersInfo();
        }

        /// <summary>
        /// Resets active controllers and layouts; FailedControllers keeps its entries.
        /// </summary>
        public void Clear()
        {
            Controllers?.Clear();
            ControllerLayoutDict?.Clear();
        }
    }
}
