/*
 * Loads dashboard parameter definitions from a JSON file and hands out, per controller, a display
 * manager holding only the parameters that apply to that controller's type and version.
 * LoadDashboardParameterFromFile must succeed before GetDashboardParamsManagerObj is called, since
 * the filter reads the loaded list. Each controller type is widened into family names ("All", the
 * type itself and every named family containing it), which are matched against each parameter's
 * device-type entries. Filtered lists are cached per type-and-version key.
 */
using Newtonsoft.Json;
using SelveMex.Enums;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SelveMex.Classes
{
    public class clsMngIns_DashboardParameters
    {
        /// <summary>
        /// Contains all possible controllers families
        /// </summary>
        private Dictionary<string, List<string>> dicControllersFamily;

        /// <summary>
        /// Dashboard Parameters - specific configuration
        /// </summary>
        private clsDashboardParametersMDT DashboardParametersobj { get; set; }

        /// <summary>
        /// Key: controllerType=>ControllerMemoryVersion, Dashboard Parameters - specific configuration for controllewr
        /// </summary>
        private Dictionary<string, List<clsDashboardParamInfo>> dicControlelrsDashboardParams { get; set; }

        /// <summary>
        /// Builds the fixed family table once, before any lookup uses it.
        /// </summary>
        public clsMngIns_DashboardParameters()
        {
            dicControlelrsDashboardParams = new Dictionary<string, List<clsDashboardParamInfo>>();
            initControllersFamilies();
        }

        /// <summary>
        /// Returns false only when the file is missing. A successful load replaces the earlier
        /// configuration, but lists already cached stay as they were; parse errors from Json.NET
        /// are not caught here.
        /// </summary>
        public bool LoadDashboardParameterFromFile(string prmDashboardParameterFilePath)
        {
            bool r = true;

            var fiTemp = new FileInfo(prmDashboardParameterFilePath);
            if (fiTemp.Exists)
            {
                var res = File.ReadAllText(fiTemp.FullName);

                DashboardParametersobj = JsonConvert.DeserializeObject<clsDashboardParametersMDT>(res);
            }
            else
            {
                r = false;//return no file status
            }

            return r;
        }

        /// <summary>
        /// On a cache hit, returns a manager over the cached list without filtering again. The list
        /// and its parameter objects are shared by every manager built for that key, so changes one
        /// manager makes to them, such as added parameters or display status, are seen by the
        /// others.
        /// </summary>
        public clsMngIns_PELTELINDashboardParameters GetDashboardParamsManagerObj(clsControllerInfo prmControllerInfoObj)
        {
            List<clsDashboardParamInfo> lstParams = null;

            var key = GetKeyForController(prmControllerInfoObj);
            if (dicControlelrsDashboardParams.ContainsKey(key))
            {
                lstParams = dicControlelrsDashboardParams[key];
            }
            else
            {
                var currVersion = prmControllerInfoObj.ControllerVersion; 
                var currControllerType = prmControllerInfoObj.ControllerType.ToString();
                var currControllerFamilies = GetControllerFamiliesByControllerType(currControllerType);

                // Keeps parameters whose DicDeviceTypes names at least one of the controller's
                // family strings.
                var lst1 = DashboardParametersobj.LstParameters.Where(ee => ee.DicDeviceTypes.Any(rr => currControllerFamilies.Contains(rr.Key))).ToList();

                lstParams = new List<clsDashboardParamInfo>();

                foreach (var paramInfo in lst1)
                {
                    bool currParameterState = false;

                    //pase 1 - before check if relevant to specific controller type
                    if (paramInfo.DicDeviceTypes.ContainsKey("All"))
                    {
                        currParameterState = paramInfo.DicDeviceTypes["All"].IsVersionSupported(currVersion);
                    }
                    else
                    {
                        // Searches in family order and stops at the first match: for
                        // AC2000_BROILER the order is "All", "AC2000_BROILER", "ALL_AC", so an
                        // exact type entry wins over a family entry.
                        foreach (var currFamilyStr in currControllerFamilies)
                        {
                            if (paramInfo.DicDeviceTypes.ContainsKey(currFamilyStr))
                            {
                                currParameterState = paramInfo.DicDeviceTypes[currFamilyStr].IsVersionSupported(currVersion);
                                break;
                            }
                        }
                    }

                    if (currParameterState == true)
                    {
                        lstParams.Add(paramInfo);
                    }
                }

                if (!dicControlelrsDashboardParams.ContainsKey(key))
                {
                    dicControlelrsDashboardParams.Add(key, lstParams);
                }
            }

            return new clsMngIns_PELTELINDashboardParameters(lstParams);
        }

        private string GetKeyForController(clsControllerInfo prmControllerInfoObj)
        {
            return $"{prmControllerInfoObj.ControllerType.ToString()}_{prmControllerInfoObj.ControllerVersion}";
        }

        private void initControllersFamilies()
        {
            //AC Controllers family
            var lstTempAllAC = new List<string>
            {
                "AC2000_BREEDER",
                "AC2000_BREEDER",
                "AC2000_BROILER",
                "AC2000_HP_BROILER",
                "AC2000_PLUS_BREEDER",
                "AC2000_PIG",
                "AC2000_PLUS_PIG",
                "AC2000_PLUS_BROILER"
            };

            var lstTemp_ALL_NEW_PLATINUMS = new List<string>()
            {
                "PLATINUM_PRO",
                "PLATINUM_PIGS"
            };

            var lstTemp_ALL_NEW_PLATINUMS_WITHOUT_LAYERS = new List<string>()
            {
                "PLATINUM_PRO",
                "PLATINUM_PIGS"
            };

            var lstTemp_ALL_BREEDER_PLATINUMS = new List<string>();


            // Walks the enum numerically from the start marker to AC2000_PLUS_PIG_Rack inclusive,
            // so it depends on the declared order of eControllerType and adds the start marker's
            // own name too. Every member in that range joins both platinum lists; those with
            // BREEDER in their name also join the breeder list.
            for (eControllerType oControlelrType = eControllerType.VIRTUAL_PLATINUM_CONTROLS_START; oControlelrType <= eControllerType.AC2000_PLUS_PIG_Rack; oControlelrType++)
            {
                lstTemp_ALL_NEW_PLATINUMS.Add(oControlelrType.ToString());
                lstTemp_ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Add(oControlelrType.ToString());

                if (oControlelrType.ToString().Contains("BREEDER"))
                {
                    lstTemp_ALL_BREEDER_PLATINUMS.Add(oControlelrType.ToString());
                }
            }

            // List.Remove drops only the first occurrence and does nothing if the name is not in
            // the list.
            lstTemp_ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove("PLATINUM_PLUS_LAYERS_PRECISION");

            dicControllersFamily = new Dictionary<string, List<string>>();

            dicControllersFamily.Add("ALL_AC", lstTempAllAC);
            dicControllersFamily.Add("ALL_NEW_PLATINUMS", lstTemp_ALL_NEW_PLATINUMS);
            dicControllersFamily.Add("ALL_NEW_PLATINUMS_WITHOUT_LAYERS", lstTemp_ALL_NEW_PLATINUMS_WITHOUT_LAYERS);
            dicControllersFamily.Add("ALL_BREEDER_PLATINUMS", lstTemp_ALL_BREEDER_PLATINUMS);
        }

        /// <summary>
        /// Starts with "All" and the type itself, then adds each family key whose list contains the
        /// exact type name; a type in no family yields just those two entries.
        /// </summary>
        private List<string> GetControllerFamiliesByControllerType(string prmControllerType)
        {
            List<string> r = new List<string> { "All", prmControllerType };

            foreach(var ff in dicControllersFamily)
            {
                if (ff.Value.Contains(prmControllerType) && !r.Contains(ff.Key))
                {
                    r.Add(ff.Key);
                }
            }

            return r;
        }
    }
}
