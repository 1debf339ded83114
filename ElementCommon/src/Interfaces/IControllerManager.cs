/*
 * Registry of controllers by house number. It keeps separate dictionaries of working and failed
 * controllers plus a layout per house, and can return site controller info or clear its contents.
 */
using System.Collections.Generic;
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public interface IControllerManager
    {
        ControllerDictionary Controllers { get; }
        ControllerDictionary FailedControllers { get; }
        Controller GetController(int houseNumber);
        /// <summary>Puts a controller at a house number; null removes it.</summary>
        void SetController(int houseNumber, Controller controller);
        Dictionary<int, ControllerLayout> ControllerLayoutDict { get; }
        SiteControllerInfoResponse GetSiteControllerInfo();
        void Clear();
    }
}
