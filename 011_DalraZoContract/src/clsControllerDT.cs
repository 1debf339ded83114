using Velvono.Interfaces.Models;
using DalraZo.Contract.Items;
namespace DalraZo.Contract
{
    public class clsControllerDT
    {
        public int GrowthDay { get; set; }
        public structDT ControllerDT { get; set; }
    }
}
