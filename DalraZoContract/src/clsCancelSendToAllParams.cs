/*
 * Parameter object holding a command ID, house number, token and client language index, with no
 * logic of its own.
 */
namespace DalraZo.Contract
{
    public class clsCancelSendToAllParams
    {
        public int CommandID { get; set; }
        public int HouseNumber { get; set; }
        public string TokenID { get; set; }
        public int ClientLanguageIndex { get; set; }
    }
}
