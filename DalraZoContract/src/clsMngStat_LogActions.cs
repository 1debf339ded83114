/*
 * Builds, once per process, lookup tables of log event types and log actions by reading attributes
 * off the members of eLogEventType and eLogActionType, keyed by each member's numeric value as a
 * string. Init must run first, because it sets the language manager, both dictionaries and the
 * prepared list of end-process action IDs that the other methods read. The list's form follows
 * clsMngStat_AppSettings.RuntimeMode: a one-column DataTable in Web mode, otherwise a
 * comma-separated string. GetEventTypes and GetLogActionMetadata return localized copies, and fall
 * back to the attribute's own text when the language manager gives a blank value.
 * GetLogActionIDsDataTable and GetLogActionIDsStr return end-process action IDs as XML or as a
 * comma list. They return all such IDs, a single given ID, or the IDs of one event type.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using DalraZo.Contract.Enums;
using DalraZo.Helpers.MultiLnaguages;

namespace DalraZo.Contract
{
    public static class clsMngStat_LogActions
    {
        #region static

        #region vars

        private const string C_ActionIDsDelimiter = ",";

        /// <summary>
        /// One-column table of every end-process action ID, filled by Init in Web mode only.
        /// </summary>
        private static DataTable logActionIDsDataTable;

        /// <summary>
        /// Comma-separated end-process action IDs, filled by Init when not in Web mode.
        /// </summary>
        private static string logActionIDsStr;

        #endregion vars

        #region props

        /// <summary>
        /// Set only by Init; looked up with a language name and an enum member name as the key.
        /// </summary>
        public static clsHelperMngIng_MultiLanguage MultiLanguageManagerObj { get; private set; }

        /// <summary>Holds the first level (general) events, which is event type</summary>
        public static Dictionary<string, LogEventTypeMetadataAttribute> DicEventTypes { get; set; }

        /// <summary>Holds the low level actions (real 'Action' types). Are managed in code based at LowLevelEventTypeID property, what simulates a two keys dictionary.</summary>
        public static Dictionary<string, LogActionMetadataAttribute> DicLogActions { get; set; }

        #endregion props

        #region IO
        public static void Init(clsHelperMngIng_MultiLanguage prmMultiLanguageManagerObj)
        {
            // Each call replaces both dictionaries, so a repeated Init rebuilds everything from
            // scratch instead of adding to old entries.
            MultiLanguageManagerObj = prmMultiLanguageManagerObj;
            DicEventTypes = new Dictionary<string, LogEventTypeMetadataAttribute>();
            DicLogActions = new Dictionary<string, LogActionMetadataAttribute>();

            // The same mode test is repeated when rows are added below, so entries go to whichever
            // container was created here.
            if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Web)
            {
                //prepare the table once for reusing
                logActionIDsDataTable = new DataTable();
                logActionIDsDataTable.Columns.Add("LowLevelEventTypeID", typeof(int));
            }
            else
            {
                logActionIDsStr = string.Empty;
            }

            //prepare all attributes
            foreach (eLogEventType eventType in Enum.GetValues(typeof(eLogEventType)))
            {
                // The member is found by the name ToString returns; when two names share a value,
                // only that one name's attribute is read.
                MemberInfo[] eventTypeInfo = typeof(eLogEventType).GetMember(eventType.ToString());
                if (eventTypeInfo != null && eventTypeInfo.Length > 0)
                {
                    LogEventTypeMetadataAttribute tmpLogEventTypeMetadata = eventTypeInfo[0].GetCustomAttribute<LogEventTypeMetadataAttribute>();
                    if (tmpLogEventTypeMetadata != null)
                    {
                        // EnumID and EnumName are filled from the enum member so that the
                        // dictionary key and the language lookups can use them later.
                        tmpLogEventTypeMetadata.EnumID = (int)eventType;
                        tmpLogEventTypeMetadata.EnumName = eventType.ToString();
                        // Enum.GetValues can yield the same value more than once; only the first
                        // is kept, so Add never throws on a duplicate key.
                        if (!DicEventTypes.ContainsKey(tmpLogEventTypeMetadata.EnumID.ToString()))
                        {
                            DicEventTypes.Add(tmpLogEventTypeMetadata.EnumID.ToString(), tmpLogEventTypeMetadata);
                        }
                    }
                }
            }

            // by field, as a value's name may be an alias of the member that holds its metadata
            foreach (FieldInfo field in typeof(eLogActionType).GetFields(BindingFlags.Public | BindingFlags.Static))
            {
                eLogActionType action = (eLogActionType)field.GetValue(null);
                MemberInfo[] MemberInfo = { field };
                if (MemberInfo != null && MemberInfo.Length > 0)
                {
                    LogActionMetadataAttribute tmpLogActionMetadata = MemberInfo[0].GetCustomAttribute<LogActionMetadataAttribute>();
                    // Actions with no attribute or with a blank FriendlyName are left out of every
                    // table and ID list.
                    if (tmpLogActionMetadata != null && !string.IsNullOrWhiteSpace(tmpLogActionMetadata.FriendlyName))
                    {
                        tmpLogActionMetadata.EnumID = (int)action;
                        tmpLogActionMetadata.EnumName = field.Name;

                        if (!DicLogActions.ContainsKey(tmpLogActionMetadata.EnumID.ToString()))
                        {
                            // Event types are loaded first, so the parent can be linked here; with
                            // no matching EventTypeID, LogEventTypeMetadata stays null, and
                            // GetLogActionMetadata checks for that.
                            if (DicEventTypes.ContainsKey(tmpLogActionMetadata.EventTypeID.ToString()))
                            {
                                tmpLogActionMetadata.LogEventTypeMetadata = DicEventTypes[tmpLogActionMetadata.EventTypeID.ToString()];
                            }

                            DicLogActions.Add(tmpLogActionMetadata.EnumID.ToString(), tmpLogActionMetadata);
                            // Only end-process actions go into the prepared ID list that
                            // GetLogActionIDsDataTable and GetLogActionIDsStr return when no
                            // filter is given.
                            if (tmpLogActionMetadata.IsEndProcessAction)
                            {
                                if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Web)
                                {
                                    logActionIDsDataTable.Rows.Add(new object[] { tmpLogActionMetadata.EnumID });
                                }
                                else
                                {
                                    // Each ID is prefixed with the delimiter, so IDs 3 and 7 build
                                    // ",3,7".
                                    logActionIDsStr += C_ActionIDsDelimiter + tmpLogActionMetadata.EnumID.ToString();
                                }
                            }
                        }
                    }
                }
            }

            if (clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.Gateway)
            {
                // Strips the leading delimiter: ",3,7" becomes "3,7". This runs in Gateway mode
                // only. The length guard leaves an empty string as it is.
                if (logActionIDsStr.Length > 1)
                {
                    logActionIDsStr = logActionIDsStr.Substring(1);
                }
            }
        }

        /// <summary>
        /// Returns every loaded event type in a flat list. It also returns end-process actions
        /// grouped under their EventTypeID string, for example "2" mapping to the actions of event
        /// type 2.
        /// </summary>
        public static clsResponseEventTypes GetEventTypes(string prmLanguageName)
        {
            //prepare structure
            clsResponseEventTypes retVal = new clsResponseEventTypes
            {
                LstEventTypes = new List<clsListItem>(),
                DicSubEventTypes = new Dictionary<string, List<clsListItem>>()
            };

            //prepare list of general event types
            foreach (var eventType in DicEventTypes.Values)
            {
                clsListItem newEventType = new clsListItem();
                newEventType.ID = eventType.EnumID.ToString();
                // The enum member name is the translation key; a blank translation falls back to
                // the attribute's EventTypeName.
                newEventType.Text = MultiLanguageManagerObj.GetValue(prmLanguageName, eventType.EnumName);
                if (string.IsNullOrWhiteSpace(newEventType.Text)) { newEventType.Text = eventType.EventTypeName; }
                retVal.LstEventTypes.Add(newEventType);
            }

            //prepare list of low level actions
            foreach (var action in DicLogActions.Values)
            {
                // Actions that are not end-process actions never appear in the sub lists, which
                // matches the ID lists built by Init.
                if (!action.IsEndProcessAction) continue;

                //add the collection - step 1
                if (!retVal.DicSubEventTypes.ContainsKey(action.EventTypeID.ToString()))
                {
                    // A group's list is created when the first action of that event type is met;
                    // event types with no end-process actions get no entry.
                    retVal.DicSubEventTypes.Add(action.EventTypeID.ToString(), new List<clsListItem>());
                }

                clsListItem newLogAction = new clsListItem();
                newLogAction.ID = action.EnumID.ToString();
                newLogAction.Text = MultiLanguageManagerObj.GetValue(prmLanguageName, action.EnumName);
                if (string.IsNullOrWhiteSpace(newLogAction.Text)) { newLogAction.Text = action.FriendlyName; }
                retVal.DicSubEventTypes[action.EventTypeID.ToString()].Add(newLogAction);
            }
            return retVal;
        }

        /// <summary>
        /// Prepares DataTable (for List of events, they must have an end state) instance by event type or log action.
        /// </summary>
        /// <param name="prmLogActionID">If we need a log action.</param>
        /// <param name="prmEventTypeID">If we need by event type.</param>
        /// <returns></returns>
        public static string GetLogActionIDsDataTable(int prmLogActionID, int prmEventTypeID)
        {
            DataTable retVal = null;

            // Both IDs negative means no filter, so the table prepared by Init is reused as is.
            if (prmLogActionID < 0 && prmEventTypeID < 0)
            {
                retVal = logActionIDsDataTable;
            }
            else
            {
                retVal = new DataTable();
                retVal.Columns.Add("LowLevelEventTypeID", typeof(int));

                // A non-negative action ID takes precedence over the event type. It is placed as
                // the only row and is not checked against DicLogActions.
                if (prmLogActionID >= 0)
                {
                    retVal.Rows.Add(new object[] { prmLogActionID });
                }
                else
                {
                    // Collects the end-process actions whose EventTypeID matches; no match leaves
                    // the table without rows.
                    foreach (var action in DicLogActions.Values)
                    {
                        if (action.IsEndProcessAction && action.EventTypeID == prmEventTypeID)
                        {
                            retVal.Rows.Add(new object[] { action.EnumID });
                        }
                    }
                }
            }

            // The rows are turned into an XML string: IDs 5 and 9 give a Root element with two
            // Item elements whose LowLevelEventTypeID attributes are 5 and 9, and an empty table
            // gives an empty Root.
            string innerRetVal = new XDocument(
                new XElement("Root",
                from row in retVal.AsEnumerable()
                select new XElement("Item",
                        new XAttribute("LowLevelEventTypeID", row["LowLevelEventTypeID"])
                        )
                )
            ).ToString();

            return innerRetVal;
        }

        /// <summary>
        /// Prepares list of IDs as string (for List of events, they must have an end state) instance by event type or log action.
        /// </summary>
        /// <param name="prmLogActionID">If we need a log action.</param>
        /// <param name="prmEventTypeID">If we need by event type.</param>
        /// <returns></returns>
        public static string GetLogActionIDsStr(int prmLogActionID, int prmEventTypeID)
        {
            string retVal = null;

            // Both IDs negative returns the string that Init prepared, unfiltered.
            if (prmLogActionID < 0 && prmEventTypeID < 0)
            {
                retVal = logActionIDsStr;
            }
            else
            {
                retVal = string.Empty;

                // A given action ID wins over the event type and is returned alone, for example
                // "12".
                if (prmLogActionID >= 0)
                {
                    retVal = prmLogActionID.ToString();
                }
                else
                {
                    foreach (var action in DicLogActions.Values)
                    {
                        if (action.IsEndProcessAction && action.EventTypeID == prmEventTypeID)
                        {
                            // Builds a leading delimiter, for example ",4,8", that is removed
                            // below.
                            retVal += C_ActionIDsDelimiter + action.EnumID.ToString();
                        }
                    }

                    // Removes the leading delimiter, so ",4,8" becomes "4,8"; when nothing
                    // matched, the result stays an empty string.
                    if (retVal.Length > 1)
                    {
                        retVal = retVal.Substring(1);
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Gets the meta data of specific action.
        /// </summary>
        /// <param name="prmLogActionID"></param>
        /// <returns></returns>
        public static LogActionMetadataAttribute GetLogActionMetadata(string prmLanguageName, string prmLogActionID)
        {
            LogActionMetadataAttribute retVal = null;

            // A blank or unknown ID returns null.
            if (!string.IsNullOrWhiteSpace(prmLogActionID) && DicLogActions.ContainsKey(prmLogActionID))
            {
                LogActionMetadataAttribute origLogActionMetadata = DicLogActions[prmLogActionID];
                // A new attribute is built rather than the stored one being returned, so callers
                // cannot change the shared dictionary entry. Only FriendlyName, IsAdvanced and a
                // localized event type name are set; EnumID, EventTypeID and the other fields keep
                // their defaults.
                retVal = new LogActionMetadataAttribute {
                    FriendlyName = MultiLanguageManagerObj.GetValue(prmLanguageName, origLogActionMetadata.EnumName),
                    IsAdvanced = origLogActionMetadata.IsAdvanced
                };

                // A blank translation falls back to the FriendlyName from the attribute.
                if (string.IsNullOrWhiteSpace(retVal.FriendlyName)) { retVal.FriendlyName = origLogActionMetadata.FriendlyName; }

                // The event type name is copied only when Init linked a parent event type.
                if (origLogActionMetadata.LogEventTypeMetadata != null)
                {
                    retVal.LogEventTypeMetadata = new LogEventTypeMetadataAttribute { EventTypeName = MultiLanguageManagerObj.GetValue(prmLanguageName, origLogActionMetadata.LogEventTypeMetadata.EnumName) };
                    if (string.IsNullOrWhiteSpace(retVal.LogEventTypeMetadata.EventTypeName)) { retVal.LogEventTypeMetadata.EventTypeName = origLogActionMetadata.LogEventTypeMetadata.EventTypeName; }
                }
            }

            return retVal;
        }

        #endregion IO

        #endregion static
    }
}
