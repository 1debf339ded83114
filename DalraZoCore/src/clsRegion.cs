/*
 * Holds a region as three independently settable strings, code, name and URL, with no behavior of
 * its own.
 */
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Helpers.Data;
using DalraZo.Helpers.Validation;

namespace DalraZo.Core
{
    public class clsRegion
    {
        #region Properties

        public string RegionCode { get; set; }
        public string RegionName { get; set; }
        public string URL { get; set; }

        #endregion
    }
}
