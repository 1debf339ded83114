using System.Collections.Generic;
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public interface IControllerManager
    {
        ControllerDictionary Controllers { get; }
        ControllerDictionary FailedControllers { get; }
        Controller GetController(int houseNumber);
        Dictionary<int, ControllerLayout> ControllerLayoutDict { get; }
        SiteControllerInfoResponse GetSiteControllerInfo();
        void Clear();
    }
}
