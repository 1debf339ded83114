/*
 * Holds the parameter list read from the JSON file; LstParameters stays null until deserialization
 * sets it.
 */
using System.Collections.Generic;

namespace SelveMex.Classes
{
    public class clsDashboardParametersMDT
    {
        public List<clsDashboardParamInfo> LstParameters { get; set; }

        public clsDashboardParametersMDT()
        {

        }
    }
}
