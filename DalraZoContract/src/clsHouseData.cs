/*
 * Groups a house's menu, its supported languages keyed by string, its controller users, its
 * controller type info and a language name into one data object with no behaviour.
 */
using Velvono.Interfaces.Models;
using System.Collections.Generic;

namespace DalraZo.Contract
{
    public class clsHouseData
    {
        public clsMenuItem Menu { get; set; }
        public Dictionary<string, clsLanguage> DicSupportedLanguages { get; set; }
        public List<clsTouchUser> LstControllerUsers { get; set; }

        public clsControllerTypeInfo HouseControllerTypeInfo { get; set; }

        public string TouchLanguageName { get; set; }
    }
}
