/*
 * Request parameters for fetching the menu of one room in one house, with the caller's token and
 * chosen language.
 */
namespace DalraZo.Contract
{
    public class clsGetMenuParams
    {
        public int HouseNumber { set; get; }

        public int RoomNumber { set; get; }

        public string UserToken { get; set; }

        public int ClientLanguageIndex { get; set; }

        public string LanguageName { get; set; }
    }
}
