using DalraZo.Contract;

namespace DalraZo.Core
{
    /// <summary>A house's controller date (clsHouse.ControllerDate): the growth day and controller date and time.</summary>
    public class clsControllerDate : clsControllerDT
    {
    }
}
