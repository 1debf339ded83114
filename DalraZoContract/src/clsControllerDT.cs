/*
 * Pairs a GrowthDay integer with a structDT value, with no behaviour attached.
 */
using Velvono.Interfaces.Models;
namespace DalraZo.Contract
{
    public class clsControllerDT
    {
        public int GrowthDay { get; set; }
        public structDT ControllerDT { get; set; }
    }
}
