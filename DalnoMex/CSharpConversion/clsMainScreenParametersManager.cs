/*
 * Holds the list of main-screen parameter definitions and answers lookups, display changes and
 * relevance checks against it. The list is filled either from a comma- or tab-separated table file
 * or by copying a given list. A row's relevance comes from its relevance cell, which names
 * controller types or type groups plus version limits. That cell is matched against the controller
 * type and version last stored by LoadControllerType, get_RelevantItems or the copying
 * constructor. Lookups pass the search key and mode through fields to the FindItem predicate and
 * leave the found position in a shared index field. The update methods then use that index to take
 * an item out, change one member and insert it back at the same place.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Microsoft.VisualBasic.FileIO;
using System.IO;
using System.Text;
using System.Web.Script.Serialization;
using TeldaRo;

namespace DalnoMex
{
    /// <summary>
    /// One instance owns one parameter list; the three constructors differ only in how that list is
    /// filled.
    /// </summary>
    public class clsMainScreenParametersManager
    {
        /// <summary>
        /// Item currently taken out of the list by GetItem; the update methods change it and then
        /// insert it back.
        /// </summary>
        private MainScreenParameterExtendDefinition m_structItem;
        /// <summary>
        /// Search key and search mode read by FindItem; each lookup sets both immediately before
        /// calling FindIndex.
        /// </summary>
        private MainScreenParametersKeys m_strItemToSearch;
        private string m_strSearchItemBy;
        /// <summary>
        /// Position found by the last lookup. SetAllParametersDisplayStatusToDisplay,
        /// ResetAllParametersValues and SetLanguage also use it as their loop cursor, because
        /// SetMemberDefaultValuesToAllItems acts on whatever index it holds.
        /// </summary>
        private int m_intItemIndex = 0;
        private int m_intItemIndexInGrid = 0;

        /// <summary>
        /// Controller type that relevance checks compare against; set by LoadControllerType,
        /// get_RelevantItems or the copying constructor.
        /// </summary>
        private ControllerType m_enumControllerType;
        /// <summary>
        /// Section row counts filled by SetMainScreenRowsDivision; they stay 0 until it runs.
        /// </summary>
        private int m_intNOFStatusLinesInMainScreenGrid = 0;
        private int m_intNOFSensorsLinesInMainScreenGrid = 0;
        private int m_intNOFActiveLinesInMainScreenGrid = 0;
        /// <summary>
        /// Totals of relevant items per type, recomputed by UpdateParametersTypeCounters.
        /// </summary>
        private int m_intTotalStatusParameters = 0;
        private int m_intTotalSensorsParameters = 0;
        private int m_intTotalActivesParameters = 0;
        //used for version checking
        private const int MAJOR = 0;
        /// <summary>
        /// These serve as indexes into both the stored controller version list and the split dotted
        /// version text, so MAJOR is element 0, MINOR 1 and REVISION 2.
        /// </summary>
        private const int MINOR = 1;
        private const int REVISION = 2;
        /// <summary>
        /// Boolean aliases used for DisplayStatus and AllwayDisplay values.
        /// </summary>
        private const bool SHOW_ITEM = true;
        private const bool HIDE_ITEM = false;

        /// <summary>
        /// Guards the take-out-and-reinsert sequence in UpdateItemData and
        /// SetMemberDefaultValuesToAllItems; the lookup methods do not take it.
        /// </summary>
        private readonly object m_objSyncLock;
        /// <summary>
        /// Values that may appear in a row's relevance cell. The negative ones name groups that
        /// ParameterReleventForDisplay tests against the lists below, and the positive ones are
        /// compared one to one with the controller type. The constructors walk 1100 to 1121
        /// inclusive to fill the group lists, so any value placed inside that range joins them
        /// automatically.
        /// </summary>
        public enum RelevencyTypes
        {
            ALL = -1,//For all parameters
            ALL_P = -2,//For all new Platinums parameters
            AC = -3,//For all AC2000 parameters
            ALL_PP = -4, //For all PP Platinum parameters
            ALL_NEW_PLATINUMS = -5, //For all new platinums with layers
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS = -6, //SAme as above withou the lyares
            ALL_BREEDER_PLATINUMS = -7, // As named

            /// <summary>
            /// AC2000 Classic
            /// </summary>
            AC2000_PIG = 1,
            AC2000_BROILER = 2,
            AC2000_BREEDER = 3,
            AC2000_HP_BROILER = 8,
            /// <summary>
            /// Obsolete AC2000 Classic
            /// </summary>
            AC2000_PLUS_BREEDER = 30,
            AC2000_PLUS_BROILER = 31,
            AC2000_PLUS_PIG = 32,
            /// <summary>
            /// Platinum
            /// </summary>
            PLATINUM_PRO = 20,
            PLATINUM_PLUS = 23,
            PLATINUM_2_82 = 28,
            PLATINUM_PIGS = 46,
            /// <summary>
            /// MATRIX
            /// </summary>
            SMART = 61,
            RFS6 = 5,
            RSW2 = 4,
            /// <summary>
            /// The START and END markers are enumerated too, because the constructor loop includes
            /// both ends, so they are members of every group list built from this range.
            /// </summary>
            VIRTUAL_CONTROLS_TYPES_START = 1000,
            VIRTUAL_PLATINUM_CONTROLS_START = 1100, //Don't ever change this value.
            PLATINUM_PLUS_BROILER_PRECISION = 1101,
            PLATINUM_PLUS_BREEDER_PRECISION = 1102,
            PLATINUM_PLUS_AC2000_3G_PRECISION = 1103,
            PLATINUM_PLUS_PRO_BROILER_PRECISION = 1104,
            PLATINUM_PLUS_PRO_TOUCH_PRECISION = 1105,
            PLATINUM_PLUS_PIGS_PRECISION = 1106,
            PLATINUM_PLUS_LAYERS_PRECISION = 1107,

            PLATINUM_PLUS_BROILER_STANDARD = 1108,
            PLATINUM_PLUS_BREEDER_STANDARD = 1109,
            PLATINUM_PLUS_AC2000_3G_STANDARD = 1110,
            PLATINUM_PLUS_PRO_STANDARD = 1111, //Platinum++ Pro
            PLATINUM_PLUS_PRO_TOUCH_STANDARD = 1112,
            PLATINUM_PLUS_PRO_BREEDER_STANDARD = 1113,
            PLATINUM_PLUS_PIGS_STANDARD = 1114,
            PLATINUM_PLUS_PRO_LAYER_PRECISION=1115,
            PLATINUM_PLUS_PRO_BREEDER_PRECISION = 1116,
            PLATINUM_PLUS_PRO_PIGS_PRECISION=1117,
            PLATINUM_PLUS_LAYERS_STANDARD = 1118,
            PLATINUM_PLUS_PRO_LAYERS_STANDARD = 1119,
            PLATINUM_PLUS_PRO_PIGS_STANDARD = 1120,
            VIRTUAL_PLATINUM_CONTROLS_END = 1121,

            /// <summary>
            /// No constructor walks the RFS6 virtual range, so these values match only by direct
            /// comparison in the relevance check.
            /// </summary>
            VIRTUAL_RFS6_CONTROLS_START = 1122,
            RFS6_SINGLE_LINE = 1123,
            RFS6_MULTI_LINE = 1124,
            VIRTUAL_RFS6_CONTROLS_END = 1125,
            VIRTUAL_CONTROLS_TYPES_END = 1126,
        }
        //This is All Platinum new Controllers namely Platinum-Pro-BM-3G and Platinum-3G from Rev. 6.0
        private readonly List<RelevencyTypes> ALL_PP = new List<RelevencyTypes>(new RelevencyTypes[]{
            RelevencyTypes.PLATINUM_PLUS,
            RelevencyTypes.PLATINUM_PRO,
            RelevencyTypes.PLATINUM_PIGS

        });
        //This is All Platinum new Controllers namely Platinum-Pro-BM-3G and Platinum-3G from Rev. 6.0
        readonly List<RelevencyTypes> ALL_PLATINUMS = new List<RelevencyTypes>(new RelevencyTypes[]{
            RelevencyTypes.PLATINUM_PLUS,
            RelevencyTypes.PLATINUM_PRO,
            RelevencyTypes.PLATINUM_2_82,
            RelevencyTypes.PLATINUM_PIGS
        });

        //Old Pardon Received
        private readonly LinkedList<RelevencyTypes> ALL_AC = new LinkedList<RelevencyTypes>(new RelevencyTypes[]{
            RelevencyTypes.AC2000_BREEDER,
            RelevencyTypes.AC2000_BREEDER,
            RelevencyTypes.AC2000_BROILER,
            RelevencyTypes.AC2000_HP_BROILER,
            RelevencyTypes.AC2000_PLUS_BREEDER,
            RelevencyTypes.AC2000_PIG,
            RelevencyTypes.AC2000_PLUS_PIG,
            RelevencyTypes.AC2000_PLUS_BROILER
        });
        //New thank god
        readonly List<RelevencyTypes> ALL_NEW_PLATINUMS = new List<RelevencyTypes>();
        //This list will contain all new platinums without the Layre
        readonly List<RelevencyTypes> ALL_NEW_PLATINUMS_WITHOUT_LAYERS = new List<RelevencyTypes>();
        //This list will contain all breeder platinums
        readonly List<RelevencyTypes> ALL_BREEDER_PLATINUMS = new List<RelevencyTypes>();

        /// <summary>
        /// The parameter definitions in file or copy order. Every lookup, update and count works on
        /// this one list, and positions in it shift when items are removed.
        /// </summary>
        private readonly System.Collections.Generic.List<MainScreenParameterExtendDefinition> m_structListMainScreenParamsDef =new System.Collections.Generic.List<MainScreenParameterExtendDefinition>();



        /// <summary>
        /// Display names collected during the file load only; later removals and renames do not
        /// change it.
        /// </summary>
        private readonly System.Collections.Generic.List<string> m_strListMainScreenParamsNames = new System.Collections.Generic.List<string>();
        private readonly System.Collections.Generic.List<string> m_strListAllwaysDisplayParamsNames = new System.Collections.Generic.List<string>();
        /// <summary>
        /// Rebuilt by UpdateItemsGridIndex: the displayed-and-relevant keys in grid order, and
        /// below it all relevant keys.
        /// </summary>
        private readonly System.Collections.Generic.List<MainScreenParametersKeys> m_enumListDisplayedItemsKeys = new System.Collections.Generic.List<MainScreenParametersKeys>();
        private readonly System.Collections.Generic.List<MainScreenParametersKeys> m_enumListRelevantItemsKeys = new System.Collections.Generic.List<MainScreenParametersKeys>();
        /// <summary>
        /// Controller version as major, minor and revision, read through the MAJOR, MINOR and
        /// REVISION indexes; CheckVersion needs all three entries present.
        /// </summary>
        private readonly System.Collections.Generic.List<int> m_intControllerVersion = new System.Collections.Generic.List<int>();
        private readonly System.Collections.Generic.Dictionary<short,string> m_strListMetaDataColumn = new System.Collections.Generic.Dictionary<short,string>();
        /// <summary>
        /// Parses the metadata JSON cell of each loaded row.
        /// </summary>
        private readonly JavaScriptSerializer m_objSerializer = new JavaScriptSerializer();
        /// <summary>
        /// Builds an empty manager with only the group lists prepared. No controller type or
        /// version is stored, so a relevance check that reaches a version comparison needs
        /// LoadControllerType or get_RelevantItems first.
        /// </summary>
        public clsMainScreenParametersManager()
        {
            m_structListMainScreenParamsDef = new System.Collections.Generic.List<MainScreenParameterExtendDefinition>();
            
            m_objSyncLock = new object();
            // Adds every virtual platinum value from 1100 to 1121 to the platinum group lists. A
            // name test also adds the four whose names contain BREEDER (1102, 1109, 1113 and 1116)
            // to the breeder list.
            for (int i = (int)RelevencyTypes.VIRTUAL_PLATINUM_CONTROLS_START; i <= (int)RelevencyTypes.VIRTUAL_PLATINUM_CONTROLS_END ; i++)
            {
                RelevencyTypes d = (clsMainScreenParametersManager.RelevencyTypes)i;
                ALL_PP.Add(d);
                ALL_PLATINUMS.Add(d);
                ALL_NEW_PLATINUMS.Add(d);
                ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Add(d);
                if (d.ToString().ToUpper().Contains("BREEDER"))
                {
                    ALL_BREEDER_PLATINUMS.Add(d);
                }
            }
            // Takes the four layer values (1107, 1115, 1118 and 1119) back out, so this group
            // covers the virtual platinums without layers.
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_LAYERS_PRECISION);
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_PRO_LAYER_PRECISION);
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_LAYERS_STANDARD);
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_PRO_LAYERS_STANDARD);
        }
        /// <summary>
        /// Prepares the same group lists and then loads the definition table. The load's boolean
        /// result is not kept, so a missing or unreadable file shows only as an empty or shorter
        /// list.
        /// </summary>
        public clsMainScreenParametersManager(string _MainScreenParamsFileName, Lang DisplayLanguage)
        {
            m_objSyncLock = new object();
            for (int i = (int)RelevencyTypes.VIRTUAL_PLATINUM_CONTROLS_START; i <= (int)RelevencyTypes.VIRTUAL_PLATINUM_CONTROLS_END; i++)
            {
                RelevencyTypes d = (clsMainScreenParametersManager.RelevencyTypes)i;
                ALL_PP.Add(d);
                ALL_PLATINUMS.Add(d);
                ALL_NEW_PLATINUMS.Add(d);
                ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Add(d);
                if (d.ToString().ToUpper().Contains("BREEDER"))
                {
                    ALL_BREEDER_PLATINUMS.Add(d);
                }
            }
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_LAYERS_PRECISION);
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_PRO_LAYER_PRECISION);
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_LAYERS_STANDARD);
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_PRO_LAYERS_STANDARD);
            LoadMainScreenListFromFile(_MainScreenParamsFileName, DisplayLanguage);
        }
        /// <summary>
        /// Loads and instance from the DataGrid
        /// </summary>
        /// <param name="ControllerType">The controller type</param>
        /// <param name="controllerVersion">The controller version i.e. 6.00.00</param>
        /// <param name="ParameterData">The parameters definitions to copy</param>
        public clsMainScreenParametersManager(ControllerType ControllerType, int[] controllerVersion, List<MainScreenParameterExtendDefinition> ParameterData)
        {
            m_objSyncLock = new object();
            for (int i = (int)RelevencyTypes.VIRTUAL_PLATINUM_CONTROLS_START; i <= (int)RelevencyTypes.VIRTUAL_PLATINUM_CONTROLS_END; i++)
            {
                RelevencyTypes d = (clsMainScreenParametersManager.RelevencyTypes)i;
                ALL_PP.Add(d);
                ALL_PLATINUMS.Add(d);
                ALL_NEW_PLATINUMS.Add(d);
                ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Add(d);
                if (d.ToString().ToUpper().Contains("BREEDER"))
                {
                    ALL_BREEDER_PLATINUMS.Add(d);
                }
            }
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_LAYERS_PRECISION);
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_PRO_LAYER_PRECISION);
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_LAYERS_STANDARD);
            ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Remove(RelevencyTypes.PLATINUM_PLUS_PRO_LAYERS_STANDARD);
            // Type and version are stored before CopyData because CopyData recomputes each item's
            // relevance from them.
            m_enumControllerType = ControllerType;
            // The array is taken as given; CheckVersion later reads elements 0 to 2, so it needs
            // at least three numbers.
            m_intControllerVersion.AddRange(controllerVersion);
            CopyData(ParameterData);
        }
        /// <summary>
        /// Reads the table in two passes: the first finds the delimiter, and the second builds one
        /// definition per data row whose first cell names a known MainScreenParametersKeys value.
        /// Returns false when the file is missing or any data row throws while being read, and rows
        /// already added stay in the list. Returns true otherwise.
        /// </summary>
        private bool LoadMainScreenListFromFile(string _FileName, Lang DisplayLanguage)
        {
            string[] fields;
            bool FileExisit = false;
            string SplitParameter = ",";
            Encoding fileEncoding = null;
            bool ParameterExistInFieldsList = false;
            int ItemIndexInGrid = 0;
            MainScreenParameterExtendDefinition MSDefinition = null;
            ParameterType ParamType = ParameterType.Status;
            // All Lang values in ascending numeric order; each value doubles as the column index
            // of that language's name.
            Lang[] L = (Lang[])Enum.GetValues(DisplayLanguage.GetType());



            // Try to detect the encoding the file was saved in.
            fileEncoding = System.Text.Encoding.Default;

            // The list is cleared before the existence check, so a missing file leaves the manager
            // empty.
            m_structListMainScreenParamsDef.Clear();
            //If UNICODE char are used, should chang the encodoing accordingly
            if (!System.IO.File.Exists(_FileName))
            {
                return false;
            }
            FileStream stream = new FileStream(_FileName, FileMode.Open, FileAccess.Read, FileShare.Read);
            // Looks at the first four bytes for a byte order mark to choose the reader encoding;
            // with no recognised mark the system default code page is used.
            if (stream.CanSeek)
            {
                //Read the BOM
                byte[] bom = new byte[5];
                stream.Read(bom, 0, 4);

                // Analyze the BOM
                if (bom[0] == 0xef && bom[1] == 0xbb && bom[2] == 0xbf) fileEncoding = System.Text.Encoding.Unicode;
                else if (bom[0] == 0xff && bom[1] == 0xfe) fileEncoding = System.Text.Encoding.Unicode; //UTF-16LE
                else if (bom[0] == 0xfe && bom[1] == 0xff) fileEncoding = System.Text.Encoding.Unicode; //UTF-16BE
                else if (bom[0] == 0 && bom[1] == 0 && bom[2] == 0xfe && bom[3] == 0xff) fileEncoding = System.Text.Encoding.Unicode; //UTF-32BE
                else fileEncoding = System.Text.Encoding.Default;
            }
            // The stream only serves the byte order mark check; TextFieldParser opens the file
            // again by name.
            stream.Close();
            
            // The first pass reads only the header row. If splitting by comma yields a single
            // field, the file is treated as tab separated; a header "A\tB\tC" read with commas
            // gives one field, so the tab is chosen.
            using (TextFieldParser parser = new TextFieldParser(_FileName, fileEncoding))
            {
                parser.SetDelimiters(SplitParameter);
                fields = parser.ReadFields();
                
                // For an empty file ReadFields returns null, and reading Length on it throws out
                // to the caller.
                if(fields.Length==1)
                {
                    SplitParameter = "\t";
                }
            }

            FileExisit = System.IO.File.Exists(_FileName);
            if (FileExisit)
            {
                // The second pass uses the chosen delimiter and builds the definitions.
                using (TextFieldParser parser = new TextFieldParser(_FileName, fileEncoding))
                {
                    
                    parser.SetDelimiters(SplitParameter);
                    //Read the header from the first line
                    fields = parser.ReadFields();
                    // Columns are located by header name. Category, Position, Title, Icon,
                    // ShortKeyName and unit type sit at fixed offsets 1 to 6 after the
                    // ParameterTable column. With ParameterTable in column 10, Category is read
                    // from 11, Position from 12 and the unit type from 16.
                    m_intParameterTableColumn = FindColumnNumber(fields, "ParameterTable");
                    m_intParameterCategoryColumn = (short)(m_intParameterTableColumn + 1);
                    m_intParameterPositionColumn = (short)(m_intParameterTableColumn + 2);
                    // Must follow the ParameterTable lookup, because it records header names
                    // starting at that column; it also finds the ParameterRelevent column.
                    SetMetaDataColumnsRefernce(fields);
                    if (fields.Length == 1)
                    {
                        //Error invalid format file
                    }
                    else
                    {
                        // Each iteration reads one data row; the header row has already been
                        // consumed.
                        while (!parser.EndOfData)
                        {

                            try
                            {
                                fields = parser.ReadFields();
                                // A blank first cell skips the row without using a grid index. Any
                                // exception in a row, such as a row too short for a column index,
                                // ends the load with false.
                                if (!string.IsNullOrEmpty(fields[0].Trim(' ')))
                                {
                                    ParameterExistInFieldsList = true;
                                    MSDefinition = new MainScreenParameterExtendDefinition();
                                    #region Serching Enumeration Key For The Parameters
                                    try
                                    {
                                        // Since The Defintion Has Changed A Little Bit We Need Try - Catch In
                                        MSDefinition.Key = (MainScreenParametersKeys)Enum.Parse(MSDefinition.Key.GetType(), fields[0]);
                                    }
                                    catch (Exception)
                                    {
                                        // Rows whose first cell is not a MainScreenParametersKeys
                                        // name or number are skipped, and ItemIndexInGrid does not
                                        // advance for them.
                                        ParameterExistInFieldsList = false;
                                    }
                                    #endregion
                                    if (ParameterExistInFieldsList)
                                    {
                                        // The cell at the display language's numeric value becomes
                                        // the name; if it is empty, column 1 is used.
                                        MSDefinition.Name = fields[(int)DisplayLanguage];
                                        if (string.IsNullOrEmpty(MSDefinition.Name))
                                        {
                                            MSDefinition.Name = fields[1];
                                        }
                                        MSDefinition.AllLanguageNames = new List<string>();

                                        // Keeps one name per Lang value in Enum.GetValues order,
                                        // so the list length equals the number of Lang values.
                                        for (int LanguageIndex = 0; LanguageIndex < L.Length; LanguageIndex++)
                                        {
                                            MSDefinition.AllLanguageNames.Add(fields[(int)L[LanguageIndex]]);
                                        }

                                        // New rows start shown, relevant and not pinned, with
                                        // their load order as grid index.
                                        MSDefinition.DisplayStatus = SHOW_ITEM;
                                        MSDefinition.IndexInGrid = ItemIndexInGrid;
                                        MSDefinition.AllwayDisplay = HIDE_ITEM;
                                        MSDefinition.ReleventInfo = fields[m_intReleventInfoColumn];
                                        // Section marker rows switch ParamType, and because
                                        // ParamType survives across rows, every later row takes
                                        // that type until the next marker. For rows STATUS_START,
                                        // A, SENSORS_START, B, row A is Status and row B is
                                        // Sensor, and the marker rows carry their own section's
                                        // type. Rows before any marker are Status.
                                        switch (MSDefinition.Key)
                                        {
                                            case MainScreenParametersKeys.STATUS_START:
                                                ParamType = ParameterType.Status;
                                                break;
                                            case MainScreenParametersKeys.SENSORS_START:
                                                ParamType = ParameterType.Sensor;
                                                break;
                                            case MainScreenParametersKeys.RELAYS_START:
                                                ParamType = ParameterType.Active;
                                                break;
                                            case MainScreenParametersKeys.HISTORY_START:
                                                ParamType = ParameterType.History;
                                                break;
                                        }
                                        // Fills the row's metadata from the JSON in the
                                        // ParameterTable cell; if the cell is empty, "#" or
                                        // unparsable, the definition keeps its default metadata.
                                        SetParameterMetaData(fields, ref MSDefinition.ParameterMetaData);
                                        MSDefinition.IsRelevent = true;
                                        MSDefinition.Type = ParamType;
                                        //BUG : it is possible to use language names for parameter table category and so on, so can't work
                                        MSDefinition.Category = fields[m_intParameterCategoryColumn];
                                        MSDefinition.Title = fields[m_intParameterTableColumn + 3];
                                        MSDefinition.Icon = fields[m_intParameterTableColumn + 4];
                                        MSDefinition.ShortKeyName = fields[m_intParameterTableColumn + 5];
                                        // If parsing fails, TryParse sets temp to the enum's zero
                                        // value, and that is what gets stored.
                                        MDT_UnitTypes temp = MDT_UnitTypes.UT_Text;
                                        if (Enum.TryParse<MDT_UnitTypes>(fields[m_intParameterTableColumn + 6], out temp))
                                        {
                                        }
                                        MSDefinition.UnitType = temp;
                                        //We'll add here the validation for the numeric value
                                        if (Simulate.IsNumeric(fields[m_intParameterPositionColumn]))
                                        {
                                            MSDefinition.Position = Convert.ToInt16(fields[m_intParameterPositionColumn]);
                                        }
                                        try
                                        {

                                            // The same ParameterTable cell names the table; a name
                                            // that does not parse falls back to General.
                                            MSDefinition.Table = (ParameterTable)Enum.Parse(MSDefinition.Table.GetType(), fields[m_intParameterTableColumn]);
                                            
                                        }
                                        catch (Exception)
                                        {
                                            MSDefinition.Table = ParameterTable.General;
                                        }
                                        // The grid index counts only rows that were added, so
                                        // indexes stay consecutive from 0.
                                        ItemIndexInGrid++;
                                        m_structListMainScreenParamsDef.Add(MSDefinition);
                                        m_strListMainScreenParamsNames.Add(MSDefinition.Name);
                                    }
                                    
                                }
                            }
                            catch
                            {//Some error has occurred while reading the fields
                                return false;
                            }
                        }
                    }
                }
            }
            else //File Does Not Exist
            {
                return false;
            }



            return true;
        }
        /// <summary>
        /// Rebuilds the list from new definitions that carry only the display flags, grid index,
        /// key, name and relevance cell of the given ones. Relevance is recomputed against the
        /// stored controller type and version rather than copied. Other members such as table,
        /// category, language names and metadata keep their defaults.
        /// </summary>
        private void CopyData(List<MainScreenParameterExtendDefinition> ParameterData)
        {
            m_structListMainScreenParamsDef.Clear();
            MainScreenParameterExtendDefinition MSDE = null;
            for (int i = 0; i < ParameterData.Count; i++)
            {
                MSDE = new MainScreenParameterExtendDefinition();
                MSDE.AllwayDisplay = ParameterData[i].AllwayDisplay;
                MSDE.DisplayStatus = ParameterData[i].DisplayStatus;
                MSDE.IndexInGrid = ParameterData[i].IndexInGrid;
                MSDE.IsRelevent = ParameterReleventForDisplay(ParameterData[i].ReleventInfo);
                MSDE.Key = ParameterData[i].Key;
                MSDE.Name = ParameterData[i].Name;
                MSDE.ReleventInfo = ParameterData[i].ReleventInfo;
                m_structListMainScreenParamsDef.Add(MSDE);
            }
        }
        /// <summary>
        /// Applies display flags from a list whose ParameterKey holds the numeric text of a key, as
        /// Convert.ToInt32 requires; a non-numeric key throws.
        /// </summary>
        private void SetDisplayStatus(List<MainScreenParameterDefinition> ParameterList)
        {

            if (m_structListMainScreenParamsDef.Count > 0)
            {
                foreach (MainScreenParameterDefinition item in ParameterList)
                {
                    UpdateItemsDisplayStatusByKey((MainScreenParametersKeys)Convert.ToInt32(item.ParameterKey), item.ParameterIsDisplay);
                }
            }
            if (m_strListAllwaysDisplayParamsNames != null)
            {
                for (m_intItemIndex = 0; m_intItemIndex < m_strListAllwaysDisplayParamsNames.Count; m_intItemIndex++)
                {
                    UpdateItemsDisplayStatusByKey((MainScreenParametersKeys)Convert.ToInt32(m_strListAllwaysDisplayParamsNames[m_intItemIndex]), true);
                }
            }
        }
        /// <summary>
        /// Pins the item whose numeric key text is given, so later hide requests are ignored by the
        /// update methods.
        /// </summary>
        private void SetParamToAllwayDisplay(string itemName)
        {
            UpdateItemData((MainScreenParametersKeys)Convert.ToInt32(itemName), clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.AllwayDisplay, true, 0);
        }
        public int TotalMainScreenStatusParameters
        {
            get
            {
                return m_intTotalStatusParameters;
            }
        }
        public int TotalMainScreenSensorsParameters
        {
            get
            {
                return m_intTotalSensorsParameters;
            }
        }
        public int TotalMainScreenActivesParameters
        {
            get
            {
                return m_intTotalActivesParameters;
            }
        }
        public int NOFStatusLinesInMainScreenGrid
        {
            get { return m_intNOFStatusLinesInMainScreenGrid; }
        }
        public int NOFSensorsLinesInMainScreenGrid
        {
            get { return m_intNOFSensorsLinesInMainScreenGrid; }
        }
        public int NOFActiveLinesInMainScreenGrid
        {
            get { return m_intNOFActiveLinesInMainScreenGrid; }
        }
        public int NumberOfItems
        {
            get { return m_structListMainScreenParamsDef.Count; }
        }
        /// <summary>
        /// Counts items that are both displayed and relevant; a shown item that is marked
        /// irrelevant is not counted.
        /// </summary>
        public int NumberOfDisplayedItems
        {
            get
            {
                int count = 0;
                foreach (MainScreenParameterExtendDefinition item in m_structListMainScreenParamsDef)
                {
                    if (item.DisplayStatus && item.IsRelevent)
                    {
                        count++;
                    }
                }
                return count;
            }
        }
        /// <summary>
        /// Everything not counted as displayed, so irrelevant items count as hidden too: 10 items
        /// with 6 shown and relevant give 4.
        /// </summary>
        public int NumberOfHiddenItems
        {
            get
            {
                int count = 0;
                count = this.NumberOfItems - this.NumberOfDisplayedItems;
                return count;
            }

        }
        /// <summary>
        /// Returns the live list; changes made through it change this manager's state directly.
        /// </summary>
        public System.Collections.Generic.List<MainScreenParameterExtendDefinition> MainScreenExtendParameters
        {
            get { return m_structListMainScreenParamsDef; }
        }
        /// <summary>
        /// Lists every item except the STATUS_START, SENSORS_START, RELAYS_START and END_PARAMS
        /// rows. ParameterKey holds the enum name, which set_MainScreenParameters can parse back.
        /// </summary>
        public System.Collections.Generic.List<MainScreenParameterDefinition> get_MainScreenParameters(bool DisplayedItemsOnly = false)
        {
            System.Collections.Generic.List<MainScreenParameterDefinition> rlist = new System.Collections.Generic.List<MainScreenParameterDefinition>();
            MainScreenParameterDefinition tempItem = new MainScreenParameterDefinition();
            List<MainScreenParametersKeys> INVALIDs = new List<MainScreenParametersKeys>(new MainScreenParametersKeys[]{
                MainScreenParametersKeys.SENSORS_START,
                MainScreenParametersKeys.STATUS_START,
                MainScreenParametersKeys.RELAYS_START,
                MainScreenParametersKeys.END_PARAMS
            });
            for (int i = 0; i < m_structListMainScreenParamsDef.Count; i++)
            {
                if (!INVALIDs.Contains(m_structListMainScreenParamsDef[i].Key))
                {
                    tempItem.ParameterKey = m_structListMainScreenParamsDef[i].Key.ToString();
                    tempItem.ParameterIsDisplay = m_structListMainScreenParamsDef[i].DisplayStatus;
                    tempItem.ParameterName = m_structListMainScreenParamsDef[i].Name.ToString();
                    tempItem.IsRelevant = m_structListMainScreenParamsDef[i].IsRelevent;
                    rlist.Add(tempItem);

                }
            }
            return rlist;
        }
        /// <summary>
        /// Applies each entry's display flag by key. Enum.Parse accepts the enum name or its
        /// number; an unknown key throws and stops the loop partway, with earlier entries already
        /// applied.
        /// </summary>
        public void set_MainScreenParameters(bool DisplayedItemsOnly, System.Collections.Generic.List<MainScreenParameterDefinition> value)
        {
            MainScreenParametersKeys tempKey = MainScreenParametersKeys.STATUS_START;
            for (int i = 0; i < value.Count; i++)
            {
                tempKey = (MainScreenParametersKeys)Enum.Parse(tempKey.GetType(), value[i].ParameterKey);
                UpdateItemsDisplayStatusByKey(tempKey, value[i].ParameterIsDisplay);
            }
        }
        public System.Collections.Generic.List<string> ParametersNames
        {
            get { return m_strListMainScreenParamsNames; }
        }
        /// <summary>
        /// Filled only by UpdateItemsGridIndex, and empty until it runs.
        /// </summary>
        public System.Collections.Generic.List<MainScreenParametersKeys> DisplayedItemsKeys
        {
            get { return m_enumListDisplayedItemsKeys; }
        }

        /// <summary>
        /// Also rebuilt by UpdateItemsGridIndex.
        /// </summary>
        public System.Collections.Generic.List<MainScreenParametersKeys> RelevantItemsKeys
        {
            get { return m_enumListRelevantItemsKeys; }
        }

        /// <summary>
        /// Stores the given type and version as the current controller, then returns the distinct
        /// key names whose relevance cell matches. It does not change any item's IsRelevent flag,
        /// but later relevance checks use the stored values.
        /// </summary>
        public System.Collections.Generic.List<string> get_RelevantItems(ControllerType controllerType, short major, short minor, short revision)
        {
            System.Collections.Generic.List<string> relList = new System.Collections.Generic.List<string>();
            m_enumControllerType = controllerType;
            m_intControllerVersion.Clear();
            m_intControllerVersion.Add(major);
            m_intControllerVersion.Add(minor);
            m_intControllerVersion.Add(revision);
            for (int i = 0; i < m_structListMainScreenParamsDef.Count; i++)
            {
                if (ParameterReleventForDisplay(m_structListMainScreenParamsDef[i].ReleventInfo))
                {
                    if (!relList.Contains(m_structListMainScreenParamsDef[i].Key.ToString()))
                    {
                        relList.Add(m_structListMainScreenParamsDef[i].Key.ToString());
                    }
                }
            }

            return relList;
        }
        /// <summary>
        /// Searches in Name mode: the item's Name must equal the key's decimal number, so ItemName
        /// "12" finds an item whose Name is "12". Returns -1 if none matches; non-numeric text
        /// throws from Convert.ToInt32.
        /// </summary>
        public int GetItemListIndex(string ItemName)
        {
            m_strItemToSearch = (MainScreenParametersKeys)Convert.ToInt32(ItemName);
            m_strSearchItemBy = "Name";
            m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(FindItem);
            if (m_intItemIndex < 0)
            {
                return -1;
            }
            return m_intItemIndex;
        }
        /// <summary>
        /// Returns 0 for a missing key, the same value the first grid row has.
        /// </summary>
        public int GetItemIndexInGrid(MainScreenParametersKeys ItemKey)
        {
            if (ItemExist(ItemKey))
            {
                return m_structListMainScreenParamsDef[m_intItemIndex].IndexInGrid;
            }
            else return 0;
        }
        public int GetItemIndex(MainScreenParametersKeys ItemKey)
        {
            m_strItemToSearch = ItemKey;
            m_strSearchItemBy = "Key";
            m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(FindItem);
            if (m_intItemIndex < 0)
            {
                return -1;
            }
            return m_intItemIndex;
        }
        /// <summary>
        /// Values are kept per source controller number; a missing key gives an empty string.
        /// </summary>
        public object GetItemValueByKey(MainScreenParametersKeys ItemKey, byte srcControllerNumber)
        {
            if (ItemExist(ItemKey))
            {
                return m_structListMainScreenParamsDef[m_intItemIndex].get_Value(srcControllerNumber);
            }
            else return "";
        }
        /// <summary>
        /// A negative index gives an empty string; an index past the end throws.
        /// </summary>
        public object GetItemValueByIndex(int ItemIndex, byte srcControllerNumber)
        {
            m_intItemIndex = ItemIndex;
            object ItemValue = null;
            if (m_intItemIndex > -1)
            {
                ItemValue = m_structListMainScreenParamsDef[m_intItemIndex].get_Value(srcControllerNumber);
                return ItemValue;
            }
            else return "";
        }
        /// <summary>
        /// Picks the name at the language's numeric value in AllLanguageNames, falling back to Name
        /// when that entry is empty. A missing key, an item without a language list or an index
        /// beyond it all return an empty string.
        /// </summary>
        public string GetItemNameByKey(MainScreenParametersKeys ItemKey, Lang SelectedLanguage)
        {
            try
            {
                m_strItemToSearch = ItemKey;
                m_strSearchItemBy = "Key";
                m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(FindItem);
                if (m_intItemIndex < 0)
                {
                    return "";
                }
                object result = m_structListMainScreenParamsDef[m_intItemIndex].AllLanguageNames[( byte )SelectedLanguage];
                if (string.IsNullOrEmpty(result.ToString()))
                {
                    return m_structListMainScreenParamsDef[m_intItemIndex].Name;
                }
                return result.ToString();                
                
            }
            catch (Exception)
            {
                return "";
            }
        }
        public string GetItemUnitTypeByIndex(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].UnitType.ToString();
        }
        public string GetItemUnitTypeByKey(MainScreenParametersKeys ItemKey)
        {
            try
            {
                m_strItemToSearch = ItemKey;
                m_strSearchItemBy = "Key";
                m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(FindItem);
                if (m_intItemIndex < 0)
                {
                    return "";
                }
                return m_structListMainScreenParamsDef[m_intItemIndex].UnitType.ToString();
            }
            catch (Exception)
            {
                return "";
            }
        }
        public string GetItemNameByIndex(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].Name;
        }
        /// <summary>
        /// Key text must be the numeric key value; a missing key reads as hidden.
        /// </summary>
        public bool GetItemDisplayStatusByKey(string ItemKey)
        {
            m_strItemToSearch = (MainScreenParametersKeys)Convert.ToInt32(ItemKey);
            m_strSearchItemBy = "Key";
            m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(FindItem);
            if (m_intItemIndex < 0)
            {
                //Item Not Found
                return false;
            }
            return GetItemDisplayStatusByIndex(m_intItemIndex);
        }
        public bool GetItemDisplayStatusByIndex(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].DisplayStatus;
        }
        public bool ItemRelevant(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].IsRelevent;
        }
        /// <summary>
        /// A missing key counts as not relevant.
        /// </summary>
        public bool ItemRelevant(MainScreenParametersKeys ItemKey)
        {
            if (!ItemExist(ItemKey))
            {
                return false;
            }
            return m_structListMainScreenParamsDef[m_intItemIndex].IsRelevent;
        }
        public ParameterTable ItemTable(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].Table;
        }
        /// <summary>
        /// A missing key reports General, the same value the file load falls back to.
        /// </summary>
        public ParameterTable ItemTable(MainScreenParametersKeys ItemKey)
        {
            if (!ItemExist(ItemKey))
            {
                return ParameterTable.General;
            }
            return m_structListMainScreenParamsDef[m_intItemIndex].Table;
        }
        //Category has been modified to hold the sensor feature name
        public string ItemCategory(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].Category;
        }
        /// <summary>
        /// Like the other key overloads below, a missing key returns the literal text "false"
        /// rather than an empty string.
        /// </summary>
        public string ItemCategory(MainScreenParametersKeys ItemKey)
        {
            if (!ItemExist(ItemKey))
            {
                return "false";
            }
            return m_structListMainScreenParamsDef[m_intItemIndex].Category;
        }
        public string ItemPosition(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].Position.ToString();
        }
        public string ItemPosition(MainScreenParametersKeys ItemKey)
        {
            if (!ItemExist(ItemKey))
            {
                return "false";
            }
            return m_structListMainScreenParamsDef[m_intItemIndex].Position.ToString();
        }
        public string ItemTitle(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].Title;
        }
        public string ItemTitle(MainScreenParametersKeys ItemKey)
        {
            if (!ItemExist(ItemKey))
            {
                return "false";
            }
            return m_structListMainScreenParamsDef[m_intItemIndex].Title;
        }
        public string ItemIcon(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].Icon;
        }
        public string ItemIcon(MainScreenParametersKeys ItemKey)
        {
            if (!ItemExist(ItemKey))
            {
                return "false";
            }
            return m_structListMainScreenParamsDef[m_intItemIndex].Icon;
        }
        public string ItemUnitType(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].UnitType.ToString();
        }
        public string ItemUnitType(MainScreenParametersKeys ItemKey)
        {
            if (!ItemExist(ItemKey))
            {
                return "false";
            }
            return m_structListMainScreenParamsDef[m_intItemIndex].UnitType.ToString();
        }
        public string ItemShortKeyName(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].ShortKeyName;
        }
        public string ItemShortKeyName(MainScreenParametersKeys ItemKey)
        {
            if (!ItemExist(ItemKey))
            {
                return "false";
            }
            return m_structListMainScreenParamsDef[m_intItemIndex].ShortKeyName;
        }
        public string ItemName(int ItemIndex)
        {
            return m_structListMainScreenParamsDef[ItemIndex].Name;
        }
        public string ItemName(MainScreenParametersKeys ItemKey)
        {
            if (!ItemExist(ItemKey))
            {
                return "false";
            }
            return m_structListMainScreenParamsDef[m_intItemIndex].Name;
        }
        /// <summary>
        /// Counts items between two keys by list position. A STATUS_START start means position 1,
        /// which relies on that marker being first; an END_PARAMS stop means the list end. Other
        /// keys are looked up, and IncludeStartItem and IncludeStopItem move the bounds by one. A
        /// start key that is not found gives -1, so counting starts at 0 when the start is
        /// excluded.
        /// </summary>
        public int GetNumberOfItemInRange(MainScreenParametersKeys StartItem = MainScreenParametersKeys.STATUS_START, MainScreenParametersKeys StopItem = MainScreenParametersKeys.END_PARAMS, bool IncludeStartItem = false, bool IncludeStopItem = false, bool CountDisplayedItemOnly = true)
        {
            int StartAt = 0;
            int StopAt = 0;
            int CountOut = 0;
            if (StartItem == MainScreenParametersKeys.STATUS_START)
            {
                StartAt = 1;
            }
            else
            {
                StartAt = GetItemIndex(StartItem);
                if (!IncludeStartItem)
                {
                    StartAt++;
                }
            }
            if (StopItem == MainScreenParametersKeys.END_PARAMS)
            {
                StopAt = m_structListMainScreenParamsDef.Count;
            }
            else
            {
                StopAt = GetItemIndex(StopItem);
                if (IncludeStopItem)
                {
                    StopAt++;
                }
            }
            // With STATUS_START, A, B, SENSORS_START, C and the range STATUS_START to
            // SENSORS_START, StartAt is 1 and StopAt is 3. So A and B are counted if shown and
            // relevant; without CountDisplayedItemOnly the result is simply 3 - 1 = 2.
            if (CountDisplayedItemOnly)
            {
                for (int t = StartAt; t < StopAt; t++)
                {
                    if (m_structListMainScreenParamsDef[t].DisplayStatus && m_structListMainScreenParamsDef[t].IsRelevent)
                    {
                        CountOut++;
                    }
                }
            }
            else
            {
                CountOut = StopAt - StartAt;
            }
            return CountOut;
        }
        /// <summary>
        /// Copies the stored metadata into the caller's instance; a missing key or a failing copy
        /// returns false.
        /// </summary>
        public bool GetItemMetaData(MainScreenParametersKeys ItemKey, ref FieldMetaData ParamMetaData)
        {
            try
            {
                m_strItemToSearch = ItemKey;
                m_strSearchItemBy = "Key";
                m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(FindItem);
                if (m_intItemIndex < 0)
                {
                    return false;
                }
                ParamMetaData.Copy(m_structListMainScreenParamsDef[m_intItemIndex].ParameterMetaData);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        public void UpdateItemValueByKey(MainScreenParametersKeys ItemKey, object value, byte srcControllerNumber)
        {
            UpdateItemData(ItemKey, clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.value, value, srcControllerNumber);
        }
        public void UpdateItemNameByKey(MainScreenParametersKeys ItemKey, object value, byte srcControllerNumber)
        {
            UpdateItemData(ItemKey, clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.Name, value, srcControllerNumber);
        }
        /// <summary>
        /// Gives displayed and relevant items consecutive grid indexes from 0 in list order and
        /// rebuilds both key lists. For A shown, B hidden and C shown, all relevant: A gets 0 and C
        /// gets 1, the displayed keys are A, C, and the relevant keys are A, B, C. B keeps its old
        /// index.
        /// </summary>
        public void UpdateItemsGridIndex()
        {
            int IndexCounter = 0;
            MainScreenParametersKeys CurrentKey= MainScreenParametersKeys.STATUS_START;
            m_enumListDisplayedItemsKeys.Clear();
            m_enumListRelevantItemsKeys.Clear();
            for (int i = 0; i < m_structListMainScreenParamsDef.Count; i++)
            {
                if (m_structListMainScreenParamsDef[i].DisplayStatus && m_structListMainScreenParamsDef[i].IsRelevent)
                {
                    CurrentKey = m_structListMainScreenParamsDef[i].Key;
                    m_enumListDisplayedItemsKeys.Add(CurrentKey);
                    // Updates by key, so with duplicate keys the first item carrying that key
                    // receives the index.
                    UpdateItemData(CurrentKey, clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.IndexInGrid, IndexCounter, 0);
                    IndexCounter++;
                }
                if (m_structListMainScreenParamsDef[i].IsRelevent)
                {
                    m_enumListRelevantItemsKeys.Add(m_structListMainScreenParamsDef[i].Key);
                }
            }
        }
        /// <summary>
        /// A hide request is ignored for items pinned with AllwayDisplay.
        /// </summary>
        public void UpdateItemsDisplayStatusByKey(MainScreenParametersKeys ItemKey, bool NewDisplayStatus = SHOW_ITEM)
        {
            UpdateItemData(ItemKey, clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.DisplayStatus, NewDisplayStatus, 0);

        }
        /// <summary>
        /// Uses the shared index field as loop cursor, since SetMemberDefaultValuesToAllItems acts
        /// on the item at that index.
        /// </summary>
        public void SetAllParametersDisplayStatusToDisplay()
        {
            for (m_intItemIndex = 0; m_intItemIndex < m_structListMainScreenParamsDef.Count; m_intItemIndex++)
            {
                SetMemberDefaultValuesToAllItems(clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.DisplayStatus, true, 0);
            }
        }
        /// <summary>
        /// Sets every item's value for the given source controller to an empty string.
        /// </summary>
        public void ResetAllParametersValues(byte srcControllerNumber)
        {
            for (m_intItemIndex = 0; m_intItemIndex < m_structListMainScreenParamsDef.Count; m_intItemIndex++)
            {
                SetMemberDefaultValuesToAllItems(clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.value, "", srcControllerNumber);
            }
        }
        /// <summary>
        /// Removes only the first item with the key; a missing key does nothing.
        /// </summary>
        public void RemoveItem(MainScreenParametersKeys ItemKey)
        {
            m_intItemIndex = GetItemIndex(ItemKey);
            if (m_intItemIndex > -1)
            {
                m_structListMainScreenParamsDef.RemoveAt(m_intItemIndex);
            }
        }
        public void RemoveItems(params MainScreenParametersKeys[] ItemsKeyslist)
        {
            foreach (MainScreenParametersKeys key in ItemsKeyslist)
            {
                m_intItemIndex = GetItemIndex(key);
                if (m_intItemIndex > -1)
                {
                    m_structListMainScreenParamsDef.RemoveAt(m_intItemIndex);
                }
            }
        }
        public void ShowRelevantTypeOnly()
        {

        }
        /// <summary>
        /// Stores the controller type and version, marks every item whose key has no relevant item
        /// as not relevant, and recounts the type totals. It only clears IsRelevent, so items
        /// cleared by an earlier call are not marked relevant again here.
        /// </summary>
        public void LoadControllerType(ControllerInfo TypeToLoad)
        {
            System.Collections.Generic.List<int> RList = new System.Collections.Generic.List<int>();
            System.Collections.Generic.List<MainScreenParametersKeys> urList = new System.Collections.Generic.List<MainScreenParametersKeys>();

            try
            {
                m_enumControllerType = TypeToLoad.ControllerType;
                m_intControllerVersion.Clear();
                m_intControllerVersion.Add(TypeToLoad.ControllerVersionMajor);
                m_intControllerVersion.Add(TypeToLoad.ControllerVersionMinor);
                m_intControllerVersion.Add(TypeToLoad.ControllerVersionRevision);
                for (int i = 0; i < m_structListMainScreenParamsDef.Count; i++)
                {
                    try
                    {
                        // A relevance cell that fails to parse is logged and its key is not
                        // collected, so that item ends up not relevant unless another item with
                        // the same key matched.
                        if (ParameterReleventForDisplay(m_structListMainScreenParamsDef[i].ReleventInfo))
                        {
                            if (!RList.Contains((int)m_structListMainScreenParamsDef[i].Key))
                            {
                                RList.Add((int)m_structListMainScreenParamsDef[i].Key);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        Utilities.WriteErrorToFile("clsMainScreenParameterManager", "LoadSpecificTypes", "While checking " + (int)m_structListMainScreenParamsDef[i].Key + " (key info: " + m_structListMainScreenParamsDef[i].ReleventInfo + "):" + Environment.NewLine + ex.ToString());
                    }

                }

                // Relevance is decided per key: if any item with a key matched, no item with that
                // key is cleared.
                for (int i = 0; i < m_structListMainScreenParamsDef.Count; i++)
                {
                    if (!RList.Contains((int)m_structListMainScreenParamsDef[i].Key))
                    {
                        urList.Add(m_structListMainScreenParamsDef[i].Key);
                    }
                }
                // Clearing goes through UpdateItemData, which changes the first item found for
                // each key.
                for (int i = 0; i < urList.Count; i++)
                {
                    UpdateItemData(urList[i], clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.IsRelevent, false, 0);
                }
                UpdateParametersTypeCounters();
            }
            catch (Exception ex)
            {
                Utilities.WriteErrorToFile("clsMainScreenParameterManager", "LoadSpecificTypes", ex.ToString());
            }
        }
        /// <summary>
        /// Counts each section while the marker rows still exist, since the ranges are found by
        /// marker position. It then removes the markers and renumbers the grid and type totals. A
        /// second call finds no markers, so the status and sensor counts become 0 and the active
        /// count covers all displayed relevant items.
        /// </summary>
        public void SetMainScreenRowsDivision()
        {
            m_intNOFStatusLinesInMainScreenGrid = GetNumberOfItemInRange(MainScreenParametersKeys.STATUS_START, MainScreenParametersKeys.SENSORS_START);
            m_intNOFSensorsLinesInMainScreenGrid = GetNumberOfItemInRange(MainScreenParametersKeys.SENSORS_START, MainScreenParametersKeys.RELAYS_START);
            m_intNOFActiveLinesInMainScreenGrid = GetNumberOfItemInRange(MainScreenParametersKeys.RELAYS_START, MainScreenParametersKeys.END_PARAMS);
            RemoveItems(MainScreenParametersKeys.STATUS_START, MainScreenParametersKeys.SENSORS_START, MainScreenParametersKeys.RELAYS_START, MainScreenParametersKeys.END_PARAMS);
            UpdateItemsGridIndex();
            UpdateParametersTypeCounters();
        }
        /// <summary>
        /// Switches each item's Name to the given language's entry in AllLanguageNames, falling
        /// back to entry 1 when that entry is empty; the shared index field is the loop cursor.
        /// </summary>
        public void SetLanguage(Lang NewLanguage)
        {
            for (m_intItemIndex = 0; m_intItemIndex < m_structListMainScreenParamsDef.Count; m_intItemIndex++)
            {
                SetMemberDefaultValuesToAllItems(clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.Name, (object)NewLanguage, 0);
            }
        }
        /// <summary>
        /// Predicate for List.FindIndex. The criteria come from m_strSearchItemBy and
        /// m_strItemToSearch, so an unknown mode matches nothing.
        /// </summary>
        private bool FindItem(MainScreenParameterExtendDefinition item)
        {
            if (item == null)
            {
                return false;
            }
            else
            {
                switch (m_strSearchItemBy)
                {
                    case "Key":
                        if (item.Key == m_strItemToSearch)
                        {
                            return true;
                        }
                        break;
                    case "Name":
                        if (item.Name == ((int)m_strItemToSearch).ToString())
                        {
                            return true;
                        }
                        break;
                    default:
                        break;
                }
            }
            return false;
        }
        /// <summary>
        /// Sets m_intItemIndex to the first item with the key, or -1. Callers read that index right
        /// after, so no other lookup may run in between.
        /// </summary>
        private bool ItemExist(MainScreenParametersKeys ItemKey)
        {
            m_structItem = null;
            m_strItemToSearch = ItemKey;
            m_strSearchItemBy = "Key";
            //Find a Certian item by his KEy in order to access it's data memebers
            m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(FindItem);
            if (m_intItemIndex < 0)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Takes the item at m_intItemIndex into m_structItem and, by default, removes it. The
        /// update methods insert it back at that same index, so list order is unchanged afterwards.
        /// </summary>
        private bool GetItem(bool RemoveTheItem = true)
        {
                m_structItem = m_structListMainScreenParamsDef[m_intItemIndex];
                //In order to update a specific item in the collected data we first remove the item and insert it back
                if (RemoveTheItem)
                {
                    m_structListMainScreenParamsDef.RemoveAt(m_intItemIndex);
                }
                return true;
        }
        /// <summary>
        /// Changes one member of the first item with the key under the lock: the item is found,
        /// taken out, changed and reinserted at its old position. A missing key does nothing, and
        /// exceptions are logged. Values arrive as object and are converted per member.
        /// </summary>
        private void UpdateItemData(MainScreenParametersKeys ItemKey, clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers DataToUpdate, object value, byte srcControllerNumber)
        {
            lock (m_objSyncLock)
            {
                try
                {
                    if (!ItemExist(ItemKey))
                    {
                        return;
                    }
                    GetItem();
                    switch (DataToUpdate)
                    {
                        case clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.IndexInGrid:
                            m_structItem.IndexInGrid = Convert.ToInt32(value);
                            break;
                        case clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.DisplayStatus:
                            // Pinned items ignore a hide request; the break still leads to
                            // reinsertion.
                            if ((m_structItem.AllwayDisplay) && (!Convert.ToBoolean(value)))
                            {
                                break;
                            }
                            m_structItem.DisplayStatus = Convert.ToBoolean(value);
                            break;
                        case clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.value:
                            // The value is stored under the given source controller number.
                            m_structItem.set_Value(srcControllerNumber, value);
                            break;
                        case clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.AllwayDisplay:
                            m_structItem.AllwayDisplay = Convert.ToBoolean(value);
                            break;
                        case clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.IsRelevent:
                            m_structItem.IsRelevent = Convert.ToBoolean(value);
                            break;
                        case clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.Name:
                            m_structItem.Name = value.ToString();
                            break;
                    }
                    // Reinsertion at the saved index keeps the item at its old list position.
                    m_structListMainScreenParamsDef.Insert(m_intItemIndex, m_structItem);
                }
                catch (Exception ex)
                {
                    Utilities.WriteErrorToFile("clsMainScreenParameterManager", "UpdateItemData", ex.ToString());
                }
            }
        }
        /// <summary>
        /// Same take-out, change and reinsert step as UpdateItemData, but on the item at the
        /// current m_intItemIndex chosen by the calling loop, with no key lookup.
        /// </summary>
        private void SetMemberDefaultValuesToAllItems(clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers MemberToUpdate, object value, byte srcControllerNumber)
        {
            lock (m_objSyncLock)
            {
                GetItem();
                switch (MemberToUpdate)
                {
                    case MainScreenParameterDefinitionStructMembers.Name:
                        // The entry at the language's number replaces Name; an empty entry falls
                        // back to entry 1, the same column the file load uses as fallback.
                        if (!string.IsNullOrEmpty(m_structItem.AllLanguageNames[(int)(byte)value]))
                        {
                            m_structItem.Name = m_structItem.AllLanguageNames[(int)(byte)value];
                        }
                        else
                        {
                            m_structItem.Name = m_structItem.AllLanguageNames[1];
                        }
                        break;
                    case clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.IndexInGrid:
                        m_structItem.IndexInGrid = Convert.ToInt32(value);
                        break;
                    case clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.DisplayStatus:
                        if ((m_structItem.AllwayDisplay) && (!Convert.ToBoolean(value)))
                        {
                            return;
                        }
                        m_structItem.DisplayStatus = Convert.ToBoolean(value);
                        break;
                    case clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.value:
                        m_structItem.set_Value(srcControllerNumber, value);
                        break;
                    case clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.AllwayDisplay:
                        m_structItem.AllwayDisplay = Convert.ToBoolean(value);
                        break;
                    case clsMainScreenParametersManager.MainScreenParameterDefinitionStructMembers.IsRelevent:
                        m_structItem.IsRelevent = Convert.ToBoolean(value);
                        break;
                }
                m_structListMainScreenParamsDef.Insert(m_intItemIndex, m_structItem);

            }
        }
        /// <summary>
        /// Decides relevance from a cell shaped like "[types],[versions]", whose types and versions
        /// are ";" separated and matched by position. "#" or empty means not relevant. Each type is
        /// parsed as a RelevencyTypes name or number. Group values return true when the controller
        /// type is in that group, with no version check. A single type must equal the controller
        /// type and then have an empty version part or pass its version at the same position.
        /// </summary>
        private bool ParameterReleventForDisplay(string _Relevency)
        {
            if (_Relevency == "#" || string.IsNullOrEmpty(_Relevency))
                return false;

            string Parameter = _Relevency.Split(',')[0];
            string VersionString = _Relevency.Split(',')[1];

            Parameter = Parameter.Replace("[", "").Replace("]", "");
            VersionString = VersionString.Replace("[", "").Replace("]", "");

            string[] p = Parameter.Split(';');

            // With cell "[PLATINUM_PRO;AC],[6.2;xx]" and controller PLATINUM_PRO 6.3.0, position 0
            // matches the type and CheckVersion(0, "6.2;xx") passes, so the item is relevant. A
            // cell without a comma throws at the second Split index, and an unknown type name
            // throws from Enum.Parse.
            RelevencyTypes dSRCV = (RelevencyTypes)0;

            for (int x = 0; x < p.Length; x++)
            {
                dSRCV = (RelevencyTypes)Enum.Parse(dSRCV.GetType(), p[x]);
                switch (dSRCV)
                {
                    case RelevencyTypes.ALL: //-1
                        return true;
                    case RelevencyTypes.ALL_P: //-2
                        // The controller type is converted through its number to RelevencyTypes so
                        // the group lists can be searched with it.
                        if (ALL_PLATINUMS.Contains((RelevencyTypes)(int)Simulate.Val(m_enumControllerType)))
                            return true;// NO NEED TO CHECK VERSION ALL PLATINUMS
                        break;
                    case RelevencyTypes.ALL_PP:
                        if (ALL_PP.Contains((RelevencyTypes)(int)Simulate.Val(m_enumControllerType)))
                            return true;
                        break;
                    case RelevencyTypes.ALL_BREEDER_PLATINUMS:
                        if (ALL_BREEDER_PLATINUMS.Contains((RelevencyTypes)(int)Simulate.Val(m_enumControllerType)))
                            return true;
                        break;
                    case RelevencyTypes.ALL_NEW_PLATINUMS:
                        if (ALL_NEW_PLATINUMS.Contains((RelevencyTypes)(int)Simulate.Val(m_enumControllerType)))
                            return true;
                        break;
                    case RelevencyTypes.ALL_NEW_PLATINUMS_WITHOUT_LAYERS:
                        if (ALL_NEW_PLATINUMS_WITHOUT_LAYERS.Contains((RelevencyTypes)(int)Simulate.Val(m_enumControllerType)))
                            return true;
                        break;
                    case RelevencyTypes.AC:
                        if (ALL_AC.Contains((RelevencyTypes)((int)Simulate.Val(m_enumControllerType))))
                            return true;
                        break;
                    default :
                        // Version part x belongs to type part x, so the loop index is passed on to
                        // CheckVersion.
                        if (Simulate.Val(dSRCV) == Simulate.Val(m_enumControllerType))
                        {
                            if (string.IsNullOrEmpty(VersionString))
                            {//If empty no need to check version as we have a match of the Controller
                                return true;
                            }
                            if (CheckVersion(x, VersionString))
                            {
                                return true;
                            }
                        }
                        break;
                }
            }
            return false;
        }
        /// <summary>
        /// Checks the stored controller version against the index-th ";" part of the version text.
        /// "xx" accepts any version. Otherwise the major must be at least the required one, and a
        /// higher major or a minor of "xx" passes. With an equal major, the minor must be at least
        /// the required one. Then a two-part requirement passes, a revision of "xx" passes, and
        /// otherwise the revision must be equal. Against required 6.2.5, controller 6.2.5 passes,
        /// 6.2.7 fails, and 5.9.0 fails at the major.
        /// </summary>
        private bool CheckVersion(int index, string VersionsParts)
        {
            string v = VersionsParts;
            string[] vP = v.Split(';');
            string[] vPP = null;

            if (vP[index] == "xx")
            {
                return true;
            }
            else
            {
                vPP = vP[index].Split('.');
                if (m_intControllerVersion[MAJOR] >= Simulate.Val(vPP[MAJOR]))
                {
                    if (vPP[MINOR] == "xx" || m_intControllerVersion[MAJOR] > Simulate.Val(vPP[MAJOR]))
                    {
                        return true;
                    }
                    else if (m_intControllerVersion[MINOR] >= Simulate.Val(vPP[MINOR]))
                    {
                        // A requirement such as "6.2" has no revision, so a matching major and a
                        // high enough minor suffice.
                        if (vPP.Length <= 2)
                        {
                            return true;
                        }
                        if (vPP[REVISION] == "xx")
                        {
                            return true;
                        }
                        if (m_intControllerVersion[REVISION] == Simulate.Val(vPP[REVISION]))
                        {
                            return true;
                        }
                        return false;
                    }
                    return false;
                }
                return false;
            }
        }
        /// <summary>
        /// Counts relevant items of Active, Sensor and Status type; History and other types are not
        /// counted.
        /// </summary>
        private void UpdateParametersTypeCounters()
        {
            m_intTotalActivesParameters = 0;
            m_intTotalSensorsParameters = 0;
            m_intTotalStatusParameters = 0;
            for (int i = 0; i < m_structListMainScreenParamsDef.Count; i++)
            {
                if (m_structListMainScreenParamsDef[i].IsRelevent)
                {
                    switch (m_structListMainScreenParamsDef[i].Type)
                    {
                        case ParameterType.Active:
                            m_intTotalActivesParameters++;
                            break;
                        case ParameterType.Sensor:
                            m_intTotalSensorsParameters++;
                            break;
                        case ParameterType.Status:
                            m_intTotalStatusParameters++;
                            break;
                    }
                }

            }
        }
        /// <summary>
        /// Column indexes found from the header row; each is -1 when its header name is absent.
        /// </summary>
        short m_intReleventInfoColumn;
        short m_intParameterTableColumn;
        short m_intParameterCategoryColumn;
        short m_intParameterPositionColumn;
        /// <summary>
        /// Exact, case-sensitive match of the header cell; returns -1 if no cell matches.
        /// </summary>
        short FindColumnNumber(string[] fields, string ColumnName)
        {
            short i = (short)Array.IndexOf(fields, ColumnName);
            return i;
        }
        /// <summary>
        /// Looks up the ParameterRelevent column, then records each header name from the
        /// ParameterTable column to the end, keyed by column index.
        /// </summary>
        private void SetMetaDataColumnsRefernce(string[] fields)
        {
            m_intReleventInfoColumn = FindColumnNumber(fields, "ParameterRelevent");
            for (int i = m_intParameterTableColumn;i < fields.Length; i++)
            {
                m_strListMetaDataColumn.Add((short)i, fields[i]);
            }
        }
        /// <summary>
        /// Errors are swallowed, so a cell that is not valid FieldMetaData JSON leaves
        /// MetaDataStruct as it was.
        /// </summary>
        private void SetParameterMetaData(string[] fields, ref FieldMetaData MetaDataStruct)
        {
            string json = null;            
            try
            {
                json = fields[m_intParameterTableColumn];
                if (!string.IsNullOrEmpty(json) && json != "#")
                {
                    MetaDataStruct = m_objSerializer.Deserialize<FieldMetaData>(json);
                }
            }
            catch(Exception){
                
            }
        }
        /// <summary>
        /// Selects the member the update methods change. Key, AllLanguageNames and ParameterType
        /// have no case there, so passing them only reinserts the item unchanged.
        /// </summary>
        private enum MainScreenParameterDefinitionStructMembers
        {
            Key,
            Name,
            AllLanguageNames,
            DisplayStatus,
            IndexInGrid,
            value,
            AllwayDisplay,
            IsRelevent,
            ParameterType
        }
    }
}
