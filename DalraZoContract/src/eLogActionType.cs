/*
 * Declares eLogActionType, the int-based set of codes that log entries are tagged with. The codes
 * are split into numeric bands for general, web-server, gateway, service, exception, script,
 * Touch_ and gateway-event actions. Most members carry a LogActionMetadata attribute that sets
 * EventTypeID, GroupName, FriendlyName, HeaderText, IsAdvanced or IsEndProcessAction for that
 * code, and these settings can only be read back by reflection over the member's own field. The
 * last block adds alternate names that reuse an earlier member's value, plus a few new codes from
 * 20000 up, so many values have more than one name. Nothing here holds state or needs calls in a
 * set order, because every value is a compile-time constant.
 */
namespace DalraZo.Contract
{
    using System;
    using Velvono.Interfaces;
    using DalraZo.Contract;
    using DalraZo.Helpers;


    #region Enums
    #region UI Log
    /// <summary>
    /// Contains all action types that the Touch can log.
    /// </summary>
    public enum eLogActionType
    {
        #region General Log - 0 - 99
        /// <summary>
        /// General_Information and None both get 0, and Empty, NONE and General in the last block
        /// also resolve to 0, so five names share one value. The enum has no Flags attribute, so 0
        /// is an ordinary code; it is also default(eLogActionType), which an unset field of this
        /// type holds. ToString or Enum.GetName on a 0 value returns one of the five names, and
        /// .NET does not promise which. This attribute sets only IsEndProcessAction, so metadata
        /// read from the field that name leads to can differ from None's.
        /// </summary>
        [LogActionMetadata(IsEndProcessAction = true)]
        General_Information = 0,

        /// <summary>
        /// None tags 0 with EventTypeID 0, GroupName and FriendlyName "None", and both flags set,
        /// while General_Information's attribute on the same value sets only IsEndProcessAction.
        /// Attributes belong to the field, not to the value, so eLogActionType.None ==
        /// eLogActionType.General_Information is true even though reading each field's attribute
        /// gives different metadata.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "None", FriendlyName = "None", IsAdvanced = true, IsEndProcessAction = true)]
        None = 0,

        /// <summary>
        /// GroupName "Exception" is shared by values 1, 3, 4, 10, 1012, 1015 and 3000, whose
        /// EventTypeIDs are 0, 6, 5, 0, 9, 9 and 5, so grouping by GroupName and grouping by
        /// EventTypeID put these codes into different sets. ExceptionOccur in the last block also
        /// resolves to 1.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "Exception", FriendlyName = "General Exception", IsAdvanced = true, IsEndProcessAction = true)]
        General_Exception = 1,

        /// <summary>
        /// GroupName "General" here is also used by 1000, 1010, 1011, 1013 and 1014 with
        /// EventTypeID 9 and by 5000 with EventTypeID 0, so the group mixes web request codes with
        /// this setting-file code. Value 2 has no alternate name.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "General", FriendlyName = "General Load Setting File Completed", IsEndProcessAction = true)]
        General_LoadSettingFileCompleted = 2,

        /// <summary>
        /// This is the only member with EventTypeID 6. Like value 4 below, it sets no FriendlyName,
        /// so any text built from FriendlyName gets whatever the attribute type holds when that
        /// property is left unset.
        /// </summary>
        [LogActionMetadata(EventTypeID = 6, GroupName = "Exception", IsEndProcessAction = true)]
        Web_General_Exception = 3,

        /// <summary>
        /// EventTypeID 5 here is the one that several gateway exception codes use (2211, 2221,
        /// 2251, 2281 and others), as do 2400, 2410 and 3000. No name in the last block resolves to
        /// 4.
        /// </summary>
        [LogActionMetadata(EventTypeID = 5, GroupName = "Exception", IsEndProcessAction = true)]
        Gateway_General_Exception = 4,

        /// <summary>
        /// Value 5 is the only member in GroupName "JsClientLogEntry". Its EventTypeID 10 is the
        /// one shared by codes such as 1183, 1301, 2310 and 8000. Client in the last block also
        /// resolves to 5, so turning a 5 back into a name may give either name.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "JsClientLogEntry", FriendlyName = "Java Script Client Log Entry", IsEndProcessAction = true, IsAdvanced = true)]
        Js_Client_Log_Entry = 5,

        /// <summary>
        /// Values 6 to 9 have no member. A cast such as (eLogActionType)7 still compiles and runs,
        /// Enum.IsDefined returns false for it, and ToString yields "7" rather than a name. The
        /// same holds for every other gap in the numbering, such as 804, 1243 to 1300 and 1451 to
        /// 1999.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "Exception", FriendlyName = "Init Log DB Connection Error", IsEndProcessAction = true)]
        InitLog_DBConnectionError = 10,
        #endregion General Log

        #region Web Server - 800 - 999
        #region Web SignalR Class
        /// <summary>
        /// Codes 801 to 810 and 901 to 932 all use EventTypeID 9 and GroupName "SignalR" and all
        /// set IsAdvanced, so a filter on any of these properties keeps or drops this whole band
        /// together. RegisterWebSocket in the last block resolves to 801.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Gateway OnConnected", IsAdvanced = true)]
        Web_SignalR_Gateway_OnConnected = 801,

        /// <summary>
        /// RegisterWebSocketException resolves to 802. None of the codes from 801 to 810 sets
        /// IsEndProcessAction.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Gateway OnConnected - Exception", IsAdvanced = true)]
        Web_SignalR_Gateway_OnConnected_Exception = 802,

        /// <summary>
        /// WEB_IN_GatewayConnection_Disconnected resolves to 803, and
        /// WEB_IN_GatewayConnection_Disconnected_Finalized resolves to 805. No member has 804, so
        /// the numbering jumps from 803 to 805. Every value here is written out, so adding a member
        /// at 804 would add a name without shifting any other value.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Gateway OnDisconnected", IsAdvanced = true)]
        Web_SignalR_Gateway_OnDisconnected = 803,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Gateway OnDisconnected - After Handled", IsAdvanced = true)]
        Web_SignalR_Gateway_OnDisconnected_AfterHandled = 805,

        /// <summary>
        /// UnRegisterGateway resolves to 806, and InitGateway further down resolves to 809. Neither
        /// alternate name carries an attribute of its own, so reflection on those two fields finds
        /// no metadata.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Gateway OnDisconnected - Exception", IsAdvanced = true)]
        Web_SignalR_Gateway_OnDisconnected_Exception = 806,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Gateway OnReconnected", IsAdvanced = true)]
        Web_SignalR_Gateway_OnReconnected = 807,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Gateway OnReconnected - Exception", IsAdvanced = true)]
        Web_SignalR_Gateway_OnReconnected_Exception = 808,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Gateway GetGatewayInfoObj - Exception", IsAdvanced = true)]
        Web_SignalR_GetGatewayInfoObj_Exception = 809,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Gateway OnDisconnected - Different ConnectionId", IsAdvanced = true)]
        Web_SignalR_Gateway_OnDisconnected_DifferentConnectionId = 810,

        /// <summary>
        /// Codes 901 to 911 come in Before/After pairs by name, and the last block gives each one a
        /// WebSignalREvent_* name with the same value; for example,
        /// WebSignalREvent_OnBeforeIncoming is 901. Numeric order does not follow the pairs' steps:
        /// 905 (before connect) comes after 902 (after incoming).
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Before Data Arrived", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_OnBeforeIncoming = 901,

        /// <summary>
        /// 902 is the only code from 801 to 932 that sets IsEndProcessAction to true.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - After Data Arrived", IsAdvanced = true, IsEndProcessAction = true)]
        Web_LogSignalR_ServerEvent_OnAfterIncoming = 902,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Before Data Sent", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_OnBeforeOutgoing = 903,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - After Data Sent", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_OnAfterOutgoing = 904,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Before Connect", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_OnBeforeConnect = 905,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Before Disconnect", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_OnBeforeDisconnect = 906,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - After Disconnect", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_OnAfterDisconnect = 907,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Before Reconnect", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_OnBeforeReconnect = 908,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - After Reconnect", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_OnAfterConnect = 909,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - After Reconnect", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_OnAfterReconnect = 910,

        /// <summary>
        /// 911 is the last of the WebSignalREvent_* targets before the numbering jumps to 920;
        /// values 912 to 919 have no member.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Before Authorize Connect", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_OnBeforeAuthorizeConnect = 911,

        /// <summary>
        /// 920 (WebSignalREvent_OnIncomingError), 921 (Exception) and 922 (ExceptionNoElmah) keep
        /// GroupName "SignalR" rather than "Exception". Grouping by GroupName therefore leaves them
        /// out of the exception set that starts at value 1.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Exception - Incoming Error", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_Exception_OnIncomingError = 920,

        /// <summary>
        /// 921 is the value behind the alternate name Exception in the last block, so a comparison
        /// with eLogActionType.Exception matches this hub code.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Exception", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_Exception = 921,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web - SignarR - Exception - OnBaseMethod", IsAdvanced = true)]
        Web_LogSignalR_ServerEvent_Exception_OnBaseMethod = 922,

        /// <summary>
        /// 930 to 932 are the only members that write IsEndProcessAction = false. Writing it out
        /// keeps these three at false whatever default the attribute type has, while members that
        /// leave it out get that default.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web Communication Trace Message", IsAdvanced = true, IsEndProcessAction = false)]
        Web_SignalR_TraceMessageServer = 930,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web Communication Trace Message - Error", IsAdvanced = true, IsEndProcessAction = false)]
        Web_SignalR_TraceMessageServer_Error = 931,

        [LogActionMetadata(EventTypeID = 9, GroupName = "SignalR", FriendlyName = "Web Communication Trace Message - Exception", IsAdvanced = true, IsEndProcessAction = false)]
        Web_SignalR_TraceMessageServer_Exception = 932,
        #endregion Web SignalR Class

        #region Web General Class
        /// <summary>
        /// 1000 and 1010 are the only codes from 1000 to 1015 that do not set IsAdvanced, and
        /// neither has an alternate name.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "General", FriendlyName = "Web Request Started")]
        Web_GatewayObj_CreateNewWebRequestObj = 1000,

        [LogActionMetadata(EventTypeID = 9, GroupName = "General", FriendlyName = "Web Wait For Gateway Reponse")]
        Web_WaitForGatewayReponse = 1010,

        /// <summary>
        /// Codes 1011 to 1015 sit in GroupName "General", except 1012 and 1015, which use
        /// "Exception" and are the only two here that set IsEndProcessAction. The last block maps
        /// WEB_WaitForGatewayReponse_Timeout to 1012, _End to 1013 and _Failed to 1015, and
        /// WEB_IN_GatewayConnection_SetResponse_End to 1014.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "General", FriendlyName = "Web Wait For Gateway Reponse Start", IsAdvanced = true)]
        Web_WaitForGatewayReponse_Start = 1011,

        [LogActionMetadata(EventTypeID = 9, GroupName = "Exception", FriendlyName = "Web Wait For Gateway Reponse Timeout", IsAdvanced = true, IsEndProcessAction = true)]
        Web_WaitForGatewayReponse_Timeout = 1012,

        [LogActionMetadata(EventTypeID = 9, GroupName = "General", FriendlyName = "Gateway Responded", IsAdvanced = true)]
        Web_WaitForGatewayReponse_End = 1013,

        [LogActionMetadata(EventTypeID = 9, GroupName = "General", FriendlyName = "Web Set Response End", IsAdvanced = true)]
        Web_SetResponse_End = 1014,

        [LogActionMetadata(EventTypeID = 9, GroupName = "Exception", FriendlyName = "Web WaitForGatewayReponse Failed ", IsAdvanced = true, IsEndProcessAction = true)]
        Web_WaitForGatewayReponse_Failed = 1015,
        #endregion Web General Class

        #region Web Login Class
        /// <summary>
        /// From here, most web requests use four consecutive codes: *_BeforeCallGatewayMethod
        /// (advanced), *_CompleteProcess (end of process, not advanced), and a *Reponse_Start/_End
        /// pair (advanced). Login takes 1100 to 1103. The same shape recurs for gateway info,
        /// command data, menu, min/max value, validation and the later request blocks. Matching
        /// gateway-side codes reuse the EventTypeID; for login that is 1, on 1100 to 1103 and 2200
        /// to 2202.
        /// </summary>
        [LogActionMetadata(EventTypeID = 1, GroupName = "Login", FriendlyName = "Prepare User Login Request", IsAdvanced = true)]
        Web_Login_BeforeCallGatewayMethod = 1100,

        /// <summary>
        /// 1101 is the login block's only code with IsEndProcessAction, and unlike the other three
        /// it does not set IsAdvanced, so a filter that drops advanced codes still keeps it.
        /// </summary>
        [LogActionMetadata(EventTypeID = 1, GroupName = "Login", FriendlyName = "Web Login CompleteProcess", IsEndProcessAction = true)]
        Web_Login_CompleteProcess = 1101,

        /// <summary>
        /// SetLoginReponse and SetLoginReponse_End in the last block resolve to 1102 and 1103; 1100
        /// and 1101 have no alternate name.
        /// </summary>
        [LogActionMetadata(EventTypeID = 1, GroupName = "Login", FriendlyName = "Web Set Login Reponse Start", IsAdvanced = true)]
        Web_SetLoginReponse_Start = 1102,

        [LogActionMetadata(EventTypeID = 1, GroupName = "Login", FriendlyName = "Web Set Login Reponse End", IsAdvanced = true)]
        Web_SetLoginReponse_End = 1103,
        #endregion Web Login Class

        #region Web SaveGatewayInfo Class
        /// <summary>
        /// EventTypeID 11 marks both the gateway-info save codes (1120 to 1123 and 2230 to 2232)
        /// and the command-data save codes (1161 to 1164, 2260 to 2262 and 2600 to 2630), while
        /// their GroupNames differ. WEB_OUT_GatewayConnection_SaveGatewayInfo_BeforeCallingMethod
        /// resolves to 1120, and WEB_OUT_GatewayConnection_SaveGatewayInfo_Success resolves to
        /// 1121.
        /// </summary>
        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveGatewayInfo", FriendlyName = "Web Save Gateway Info Before Call Gateway Method", IsAdvanced = true)]
        Web_SaveGatewayInfo_BeforeCallGatewayMethod = 1120,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveGatewayInfo", FriendlyName = "Web Save Gateway Info CompleteProcess", IsEndProcessAction = true)]
        Web_SaveGatewayInfo_CompleteProcess = 1121,

        /// <summary>
        /// SetSaveGatewayInfoReponse and SetSaveGatewayInfoReponse_End resolve to 1122 and 1123.
        /// </summary>
        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveGatewayInfo", FriendlyName = "Web Set Save Gateway Info Reponse Start", IsAdvanced = true)]
        Web_SetSaveGatewayInfoReponse_Start = 1122,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveGatewayInfo", FriendlyName = "Web Set Save Gateway Info Reponse End", IsAdvanced = true)]
        Web_SetSaveGatewayInfoReponse_End = 1123,
        #endregion Web SaveGatewayInfo Class

        #region Web Get Command Data Class
        /// <summary>
        /// Get command data uses 1141 to 1144, starting at 1141 rather than 1140. 1141 and 1142
        /// have no alternate name, and SetGetCommandDataReponse with its _End form resolves to 1143
        /// and 1144.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetCommandData", FriendlyName = "Prepare Gateway Command Request", IsAdvanced = true)]
        Web_RNBL_GetCommandData_BeforeCallGatewayMethod = 1141,

        /// <summary>
        /// 1142 and 1162 are two of the three members that set HeaderText; the third is 2430. Both
        /// share FriendlyName "Web Request Ended", so HeaderText is the property that tells their
        /// display texts apart.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetCommandData", FriendlyName = "Web Request Ended", HeaderText = "Web Request For Gatway Command", IsEndProcessAction = true)]
        Web_RNBL_GetCommandData_CompleteProcess = 1142,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetCommandData", FriendlyName = "Web Set Get Command Data Reponse Start", IsAdvanced = true)]
        Web_SetGetCommandDataReponse_Start = 1143,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetCommandData", FriendlyName = "Web Set Get Command Data Reponse End", IsAdvanced = true)]
        Web_SetGetCommandDataReponse_End = 1144,
        #endregion Web Get Command Data Class

        #region Web Save Command Data Class
        /// <summary>
        /// Save command data uses 1161 to 1164. In the last block,
        /// Web_CommandData_BeforeCalltoGatewayMethod and Web_CommandData_CompleteProcess resolve to
        /// 1161 and 1162, and SetSaveCommandDataReponse with _End resolves to 1163 and 1164.
        /// </summary>
        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveCommandData", FriendlyName = "Prepare Gateway Save Request", IsAdvanced = true)]
        Web_RNBL_SaveCommandData_BeforeCallGatewayMethod = 1161,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveCommandData", FriendlyName = "Web Request Ended", HeaderText = "Web Request For Gatway Save Command", IsEndProcessAction = true)]
        Web_RNBL_SaveCommandData_CompleteProcess = 1162,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveCommandData", FriendlyName = "Web Set Save Command Data Reponse Start", IsAdvanced = true)]
        Web_SetSaveCommandDataReponse_Start = 1163,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveCommandData", FriendlyName = "Web Set Save Command Data Reponse End", IsAdvanced = true)]
        Web_SetSaveCommandDataReponse_End = 1164,
        #endregion Web Save Command Data Class

        #region Web Get Menu Class
        /// <summary>
        /// Only 1181 and 1182 in this block use GroupName "GetMenu" and EventTypeID 9. 1183 and
        /// 1184 switch to "OnMenuChange" and EventTypeID 10, so by group they sit with 2340, 8003
        /// and 9007 rather than with 1181 and 1182. Web_GetMenu_BeforeCalltoGatewayMethod and
        /// Web_GetMenu_CompleteProcess resolve to 1181 and 1182.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMenu", FriendlyName = "Web RNBL GetMenu Before Call Gateway Method", IsAdvanced = true)]
        Web_RNBL_GetMenu_BeforeCallGatewayMethod = 1181,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMenu", FriendlyName = "Web RNBL GetMenu Complete Process", IsEndProcessAction = true)]
        Web_RNBL_GetMenu_CompleteProcess = 1182,

        /// <summary>
        /// SetOnMenuChangeReponse and SetOnMenuChangeReponse_End resolve to 1183 and 1184.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnMenuChange", FriendlyName = "Web Set On Menu Change Reponse Start", IsAdvanced = true)]
        Web_SetOnMenuChangeReponse_Start = 1183,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnMenuChange", FriendlyName = "Web Set On Menu Change Reponse End", IsAdvanced = true)]
        Web_SetOnMenuChangeReponse_End = 1184,
        #endregion Web Save Command Data Class

        #region Web Get Min Max Value Class
        /// <summary>
        /// Min/max value uses 1201 to 1204. MinMaxValueWeb_BeforeCallGatewayMethod and
        /// MinMaxValueWeb_CompleteProcess resolve to 1201 and 1202, and SetGetMinMaxValueReponse
        /// with _End resolves to 1203 and 1204.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMinMaxValue", FriendlyName = "Web RNBL Get Min Max Value Before Call Gateway Method", IsAdvanced = true)]
        Web_RNBL_GetMinMaxValue_BeforeCallGatewayMethod = 1201,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMinMaxValue", FriendlyName = "Web RNBL Get Min Max Value Complete Process", IsEndProcessAction = true)]
        Web_RNBL_GetMinMaxValue_CompleteProcess = 1202,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMinMaxValue", FriendlyName = "Web Set Get Min Max Value Reponse Start", IsAdvanced = true)]
        Web_SetGetMinMaxValueReponse_Start = 1203,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMinMaxValue", FriendlyName = "Web Set Get Min Max Value Reponse End", IsAdvanced = true)]
        Web_SetGetMinMaxValueReponse_End = 1204,
        #endregion Web Get Min Max Value Class

        #region Web Check Validition Class
        /// <summary>
        /// Validation uses 1221 to 1224 with the same four-name mapping: the CheckValiditionWeb_*
        /// names resolve to 1221 and 1222, and SetCheckValiditionReponse with _End resolves to 1223
        /// and 1224.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "CheckValidition", FriendlyName = "Web RNBL Check Validition Before Call Gateway Method", IsAdvanced = true)]
        Web_RNBL_CheckValidition_BeforeCallGatewayMethod = 1221,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CheckValidition", FriendlyName = "Web RNBL Check Validition Complete Process", IsEndProcessAction = true)]
        Web_RNBL_CheckValidition_CompleteProcess = 1222,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CheckValidition", FriendlyName = "Web Set Check Validition Reponse Start", IsAdvanced = true)]
        Web_SetCheckValiditionReponse_Start = 1223,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CheckValidition", FriendlyName = "Web Set Check Validition Reponse End", IsAdvanced = true)]
        Web_SetCheckValiditionReponse_End = 1224,
        #endregion Web Check Validition Class

        /// <summary>
        /// House scan status takes only 1225 and 1226 here. Its response pair is 1430 and 1431 with
        /// EventTypeID 10 instead of 9, so GroupName "GetHouseScanStatus" spans both EventTypeIDs.
        /// Web_GetHouseScanStatus_StartProcess_CallGateway_BeforeCallMethod resolves to 1225 and
        /// the _AfterCallMethod form to 1226.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseScanStatus", FriendlyName = "Web Get House Scan Status Before Call Gateway Method", IsAdvanced = true)]
        Web_GetHouseScanStatus_BeforeCallGatewayMethod = 1225,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseScanStatus", FriendlyName = "Web Get House Scan Status Complete Process", IsEndProcessAction = true)]
        Web_GetHouseScanStatus_CompleteProcess = 1226,

        /// <summary>
        /// 1227 to 1230 form the confirm-temp-reminder block. Only 1229 and 1230 have alternate
        /// names, SetConfirmTempReminderReponse and its _End form.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmTempReminder", FriendlyName = "Web RNBL Confirm Temp Reminder Before Call Gateway Method", IsAdvanced = true)]
        Web_RNBL_ConfirmTempReminder_BeforeCallGatewayMethod = 1227,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmTempReminder", FriendlyName = "Web RNBL Confirm Temp Reminder Complete Process", IsEndProcessAction = true)]
        Web_RNBL_ConfirmTempReminder_CompleteProcess = 1228,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmTempReminder", FriendlyName = "Web Set Confirm Temp Reminder Reponse Start", IsAdvanced = true)]
        Web_SetConfirmTempReminderReponse_Start = 1229,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmTempReminder", FriendlyName = "Web Set Confirm Temp Reminder Reponse End", IsAdvanced = true)]
        Web_SetConfirmTempReminderReponse_End = 1230,

        /// <summary>
        /// 1231 to 1234, 1235 to 1238 and 1239 to 1242 repeat the four-code shape for cancel
        /// send-to-all, restart computer and reset commbox. In each of these blocks, only the
        /// Reponse pair gets an alternate name in the last block.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "CancelSendToAll", FriendlyName = "Web RNBL Cancel Send To All Before Call Gateway Method", IsAdvanced = true)]
        Web_RNBL_CancelSendToAll_BeforeCallGatewayMethod = 1231,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CancelSendToAll", FriendlyName = "Web RNBL Cancel Send To All Complete Process", IsEndProcessAction = true)]
        Web_RNBL_CancelSendToAll_CompleteProcess = 1232,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CancelSendToAll", FriendlyName = "Web Set Cancel Send To All Reponse Start", IsAdvanced = true)]
        Web_SetCancelSendToAllReponse_Start = 1233,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CancelSendToAll", FriendlyName = "Web Set Cancel Send To All Reponse End", IsAdvanced = true)]
        Web_SetCancelSendToAllReponse_End = 1234,

        [LogActionMetadata(EventTypeID = 9, GroupName = "RestartComputer", FriendlyName = "Web RNBL Restart Computer Before Call Gateway Method", IsAdvanced = true)]
        Web_RNBL_RestartComputer_BeforeCallGatewayMethod = 1235,

        [LogActionMetadata(EventTypeID = 9, GroupName = "RestartComputer", FriendlyName = "Web RNBL Restart Computer Complete Process", IsEndProcessAction = true)]
        Web_RNBL_RestartComputer_CompleteProcess = 1236,

        [LogActionMetadata(EventTypeID = 9, GroupName = "RestartComputer", FriendlyName = "Web Set Restart Computer Reponse Start", IsAdvanced = true)]
        Web_SetRestartComputerReponse_Start = 1237,

        [LogActionMetadata(EventTypeID = 9, GroupName = "RestartComputer", FriendlyName = "Web Set Restart Computer Reponse End", IsAdvanced = true)]
        Web_SetRestartComputerReponse_End = 1238,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ResetCommbox", FriendlyName = "Web RNBL Reset Commbox Before Call Gateway Method", IsAdvanced = true)]
        Web_RNBL_ResetCommbox_BeforeCallGatewayMethod = 1239,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ResetCommbox", FriendlyName = "Web RNBL Reset Commbox Complete Process", IsEndProcessAction = true)]
        Web_RNBL_ResetCommbox_CompleteProcess = 1240,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ResetCommbox", FriendlyName = "Web Set Reset Commbox Reponse Start", IsAdvanced = true)]
        Web_SetResetCommboxReponse_Start = 1241,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ResetCommbox", FriendlyName = "Web Set Reset Commbox Reponse End", IsAdvanced = true)]
        Web_SetResetCommboxReponse_End = 1242,

        #region Web OnAlarm Class
        /// <summary>
        /// GroupName "OnAlarm" here differs from "OnAlarmChanged", which 2310, 8005 and 9009 use,
        /// so a group view keeps 1301 and 1302 apart from those codes. SetAlarmReponse and
        /// SetAlarmReponse_End resolve to 1301 and 1302.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnAlarm", FriendlyName = "Web Set Alarm Reponse Start", IsAdvanced = true)]
        Web_SetAlarmReponse_Start = 1301,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnAlarm", FriendlyName = "Web Set Alarm Reponse End", IsAdvanced = true)]
        Web_SetAlarmReponse_End = 1302,
        #endregion Web OnAlarm Class

        #region Web OnGatewayConnected Class
        /// <summary>
        /// EventTypeID 3 appears only on 1311, 1312 and 2420, all in GroupName
        /// "OnGatewayConnected". SetOnGatewayConnectedReponse and its _End form resolve to 1311 and
        /// 1312.
        /// </summary>
        [LogActionMetadata(EventTypeID = 3, GroupName = "OnGatewayConnected", FriendlyName = "Web Set On Gateway Connected Reponse Start", IsAdvanced = true)]
        Web_SetOnGatewayConnectedReponse_Start = 1311,

        [LogActionMetadata(EventTypeID = 3, GroupName = "OnGatewayConnected", FriendlyName = "Web Set On Gateway Connected Reponse End", IsAdvanced = true)]
        Web_SetOnGatewayConnectedReponse_End = 1312,
        #endregion Web OnGatewayConnected Class

        #region Web On Unified Dashboard Data Changed Class
        /// <summary>
        /// SetOnUnifiedDashboardDataChangedReponse and SetOnUnifiedDashboardDataChangedReponse_End
        /// resolve to 1321 and 1322.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnUnifiedDashboardDataChanged", FriendlyName = "Web Set On Unified Dashboard Data Changed Reponse Start", IsAdvanced = true)]
        Web_SetOnUnifiedDashboardDataChangedReponse_Start = 1321,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnUnifiedDashboardDataChanged", FriendlyName = "Web Set On Unified Dashboard Data Changed Reponse End", IsAdvanced = true)]
        Web_SetOnUnifiedDashboardDataChangedReponse_End = 1322,

        /// <summary>
        /// 13221 is a separate value more than ten times 1322, not an extension of it. Sorting
        /// codes by value therefore puts 13221 to 13226 after 9023 and after every four-digit code.
        /// A range test such as value &lt; 2000 also leaves them out of the web codes declared
        /// around them. SetOnUnifiedDashboardDataChangedReponse_InWebSide resolves to 13221.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnUnifiedDashboardDataChanged", FriendlyName = "Web Set On Unified Dashboard Data Changed Reponse End ComboxDate", IsAdvanced = true)]
        Web_SetOnUnifiedDashboardDataChangedReponse_End_ComboxDate = 13221,

        /// <summary>
        /// EventEcho in the last block resolves to 13222.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnUnifiedDashboardDataChanged", FriendlyName = "Web Set On Unified Dashboard Data Changed Reponse BeforeSendToClient ComboxDate", IsAdvanced = true)]
        Web_SetOnUnifiedDashboardDataChangedReponse_BeforeSendToClient_ComboxDate = 13222,
        #endregion Web On Unified Dashboard Data Changed Class

        #region Web On House Dashboard Data Changed Class
        /// <summary>
        /// 13223 to 13226 use the same five-digit scheme for the house dashboard.
        /// SetOnHouseDashboardDataChangedReponse and its _End form resolve to 13223 and 13224,
        /// SetOnHouseDashboardDataChangedReponse_InWebSide to 13225, and HouseDashboardEventEcho to
        /// 13226.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnHouseDashboardDataChanged", FriendlyName = "Web Set On House Dashboard Data Changed Reponse Start", IsAdvanced = true)]
        Web_SetOnHouseDashboardDataChangedReponse_Start = 13223,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnHouseDashboardDataChanged", FriendlyName = "Web Set On House Dashboard Data Changed Reponse End", IsAdvanced = true)]
        Web_SetOnHouseDashboardDataChangedReponse_End = 13224,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnHouseDashboardDataChanged", FriendlyName = "Web Set On House Dashboard Data Changed Reponse End ComboxDate", IsAdvanced = true)]
        Web_SetOnHouseDashboardDataChangedReponse_End_ComboxDate = 13225,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnHouseDashboardDataChanged", FriendlyName = "Web Set On House Dashboard Data Changed Reponse BeforeSendToClient ComboxDate", IsAdvanced = true)]
        Web_SetOnHouseDashboardDataChangedReponse_BeforeSendToClient_ComboxDate = 13226,
        #endregion Web On House Dashboard Data Changed Class

        #region Web On Controller Status Changed Class
        /// <summary>
        /// The bare attribute sets no property, so EventTypeID, GroupName, FriendlyName and both
        /// flags keep the attribute type's defaults for 1323. Although it is declared after 13226,
        /// 1323 sits numerically between 1322 and 1331. SetControllerStatusChangedReponse resolves
        /// to it.
        /// </summary>
        [LogActionMetadata]
        Web_SetControllerStatusChangedReponse_Start = 1323,

        /// <summary>
        /// 1324 sets only IsEndProcessAction, while the other Set*Reponse_End codes from 1301 to
        /// 1450 set IsAdvanced and leave IsEndProcessAction out.
        /// SetControllerStatusChangedReponse_End resolves to 1324.
        /// </summary>
        [LogActionMetadata(IsEndProcessAction = true)]
        Web_SetControllerStatusChangedReponse_End = 1324,
        #endregion Web On Controller Status Changed Class

        #region Web On System State Changed Class
        /// <summary>
        /// 1331 to 1334 cover system state and system notification, and each pair maps to
        /// SetSystemStateReponse or SetSystemNotificationReponse with its _End form. GroupName
        /// "OnSystemNotification" is also used by 2360, 8001, 8011, 8012 and 9005.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemStateChanged", FriendlyName = "Web Set System State Reponse Start", IsAdvanced = true)]
        Web_SetSystemStateReponse_Start = 1331,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemStateChanged", FriendlyName = "Web Set System State Reponse End", IsAdvanced = true)]
        Web_SetSystemStateReponse_End = 1332,
        #endregion Web On System State Changed Class

        #region Web On System Notification Changed Class
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemNotification", FriendlyName = "Web Set System Notification Reponse Start", IsAdvanced = true)]
        Web_SetSystemNotificationReponse_Start = 1333,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemNotification", FriendlyName = "Web Set System Notification Reponse End", IsAdvanced = true)]
        Web_SetSystemNotificationReponse_End = 1334,
        #endregion Web On System Notification Changed Class

        #region Web On Controller Date Time Changed Class
        /// <summary>
        /// GroupName "OnControllerDTChanged" joins 1341 and 1342 with 2330, 8004 and 9008.
        /// SetControllerDTReponse and its _End form resolve to 1341 and 1342.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnControllerDTChanged", FriendlyName = "Web Set Controller Date Time Reponse Start", IsAdvanced = true)]
        Web_SetControllerDTReponse_Start = 1341,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnControllerDTChanged", FriendlyName = "Web Set Controller Date Time Reponse End", IsAdvanced = true)]
        Web_SetControllerDTReponse_End = 1342,
        #endregion Web On Controller Date Time Changed Class

        #region Web On Get Site Controllers Info Class
        /// <summary>
        /// On the web side, site controllers info has only the response pair 1351 and 1352
        /// (SetGetSiteControllersInfoReponse and _End). The same GroupName covers 2250 to 2252,
        /// 2840 and 2850; of those, 2251 uses EventTypeID 5 instead of 9.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSiteControllersInfo", FriendlyName = "Web Set Get Site Controllers Info Reponse Start", IsAdvanced = true)]
        Web_SetGetSiteControllersInfoReponse_Start = 1351,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSiteControllersInfo", FriendlyName = "Web Set Get Site Controllers Info Reponse End", IsAdvanced = true)]
        Web_SetGetSiteControllersInfoReponse_End = 1352,
        #endregion Web On Get Site Controllers Info Class

        #region Web Get Menu Class
        /// <summary>
        /// 1361 and 1362 reuse GroupName "GetMenu", so that group holds 1181, 1182, 1361, 1362 and
        /// 2240 to 2242. SetMenuReponse and SetMenuReponse_End resolve to 1361 and 1362.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMenu", FriendlyName = "Web Set Menu Reponse Start", IsAdvanced = true)]
        Web_SetMenuReponse_Start = 1361,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMenu", FriendlyName = "Web Set Menu Reponse End", IsAdvanced = true)]
        Web_SetMenuReponse_End = 1362,
        #endregion Web Get Menu Class

        #region Web Add User Connection Class
        /// <summary>
        /// Add and remove user connection (1371, 1372, 1381 and 1382) use EventTypeID 0. Their
        /// gateway counterparts use 0 on their Start and BeforeSetResponse codes but 5 on their
        /// Exception codes. SetAddUserConnectionReponse and SetRemoveUserConnectionReponse, each
        /// with its _End form, resolve to these four values.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "AddUserConnection", FriendlyName = "Web Set Add User Connection Reponse Start", IsAdvanced = true)]
        Web_SetAddUserConnectionReponse_Start = 1371,

        [LogActionMetadata(EventTypeID = 0, GroupName = "AddUserConnection", FriendlyName = "Web Set Add User Connection Reponse End", IsAdvanced = true)]
        Web_SetAddUserConnectionReponse_End = 1372,
        #endregion Web Add User Connection Class

        #region Web Remove User Connection Class
        [LogActionMetadata(EventTypeID = 0, GroupName = "RemoveUserConnection", FriendlyName = "Web Set Remove User Connection Reponse Start", IsAdvanced = true)]
        Web_SetRemoveUserConnectionReponse_Start = 1381,

        [LogActionMetadata(EventTypeID = 0, GroupName = "RemoveUserConnection", FriendlyName = "Web Set Remove User Connection Reponse End", IsAdvanced = true)]
        Web_SetRemoveUserConnectionReponse_End = 1382,
        #endregion Remove User Connection Class

        #region ScheduledTasksManager Class
        /// <summary>
        /// GroupName "ScheduledTasksManagerOnException" is shared by 1390 (EventTypeID 0), 2410
        /// (EventTypeID 5) and 2411 (EventTypeID 7). 1390 has no alternate name, and
        /// ScheduledTaskError resolves to 2411.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "ScheduledTasksManagerOnException", FriendlyName = "Web Scheduled Tasks Manager On Exception", IsEndProcessAction = true)]
        Web_ScheduledTasksManager_OnException = 1390,
        #endregion ScheduledTasksManager Class

        #region Web Get Specific Request Event Logs Class
        /// <summary>
        /// Get specific request event logs uses 1391 to 1394.
        /// GetSpecificRequestEventLogs__BeforeCallGateway and
        /// GetSpecificRequestEventLogs__CompleteProcess resolve to 1391 and 1392, and
        /// SetGetSpecificRequestEventLogsReponse with _End resolves to 1393 and 1394.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSpecificRequestEventLogs", FriendlyName = "Web Get Specific Request Event Logs Before Call Gateway Method", IsAdvanced = true)]
        Web_GetSpecificRequestEventLogs_BeforeCallGatewayMethod = 1391,

        /// <summary>
        /// 1392 is the only *_CompleteProcess code that also sets IsAdvanced, so a filter that
        /// drops advanced codes drops this end-of-process code as well, unlike 1101 or 1396.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSpecificRequestEventLogs", FriendlyName = "Web Get Specific Request Event Logs Complete Process", IsAdvanced = true, IsEndProcessAction = true)]
        Web_GetSpecificRequestEventLogs_CompleteProcess = 1392,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSpecificRequestEventLogs", FriendlyName = "Web Set Get Specific Request Event Logs Reponse Start", IsAdvanced = true)]
        Web_SetGetSpecificRequestEventLogsReponse_Start = 1393,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSpecificRequestEventLogs", FriendlyName = "Web Set Get Specific Request Event Logs Reponse End", IsAdvanced = true)]
        Web_SetGetSpecificRequestEventLogsReponse_End = 1394,
        #endregion Web Get Specific Request Event Logs Class

        #region Web GetHouseData Class
        /// <summary>
        /// House data uses 1395 to 1398. DEBUG_WEB_GETHOUSEDATA and DEBUG_WEB_GETHOUSEDATA_COMPLETE
        /// resolve to 1395 and 1396, and SetGetHouseDataReponse with _End resolves to 1397 and
        /// 1398.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseData", FriendlyName = "Web Get House Data Before Call Gateway Method", IsAdvanced = true)]
        Web_GetHouseData_BeforeCallGatewayMethod = 1395,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseData", FriendlyName = "Web Get House Data Complete Process", IsEndProcessAction = true)]
        Web_GetHouseData_CompleteProcess = 1396,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseData", FriendlyName = "Web Set Get House Data Reponse Start", IsAdvanced = true)]
        Web_SetGetHouseDataReponse_Start = 1397,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseData", FriendlyName = "Web Set Get House Data Reponse End", IsAdvanced = true)]
        Web_SetGetHouseDataReponse_End = 1398,
        #endregion Web GetHouseData Class

        #region Web Logout Class
        /// <summary>
        /// Logout's codes, 1400 to 1403 and 2440 to 2442, are the only ones with EventTypeID 2.
        /// GATEWAY_LOGOUT_REQUEST in the last block resolves to 1400, which makes it the one
        /// GATEWAY_* name whose value is a Web_* member rather than a Gateway_* or RNBL_* one.
        /// </summary>
        [LogActionMetadata(EventTypeID = 2, GroupName = "Logout", FriendlyName = "Prepare User Logout Request", IsAdvanced = true)]
        Web_Logout_BeforeCallGatewayMethod = 1400,

        [LogActionMetadata(EventTypeID = 2, GroupName = "Logout", FriendlyName = "Web Logout Complete Process", IsEndProcessAction = true)]
        Web_Logout_CompleteProcess = 1401,

        /// <summary>
        /// SetLogoutReponse and SetLogoutReponse_End resolve to 1402 and 1403.
        /// </summary>
        [LogActionMetadata(EventTypeID = 2, GroupName = "Logout", FriendlyName = "Web Set Logout Reponse Start", IsAdvanced = true)]
        Web_SetLogoutReponse_Start = 1402,

        [LogActionMetadata(EventTypeID = 2, GroupName = "Logout", FriendlyName = "Web Set Logout Reponse End", IsAdvanced = true)]
        Web_SetLogoutReponse_End = 1403,
        #endregion Web Logout Class

        #region Web Get Farm Users Class
        /// <summary>
        /// EventTypeID 7 covers the farm-user blocks 1404 to 1415 and 2444 to 2454, plus 2411.
        /// DEBUG_WEB_GET_FARM_USERS and DEBUG_WEB_GET_FARM_USERS_COMPLETE resolve to 1404 and 1405,
        /// and SetGetFarmUsersReponse with _End resolves to 1406 and 1407.
        /// </summary>
        [LogActionMetadata(EventTypeID = 7, GroupName = "GetFarmUsers", FriendlyName = "Web Get Farm Users Before Call Gateway Method", IsAdvanced = true)]
        Web_GetFarmUsers_BeforeCallGatewayMethod = 1404,

        [LogActionMetadata(EventTypeID = 7, GroupName = "GetFarmUsers", FriendlyName = "Web Get Farm Users Complete Process", IsEndProcessAction = true)]
        Web_GetFarmUsers_CompleteProcess = 1405,

        [LogActionMetadata(EventTypeID = 7, GroupName = "GetFarmUsers", FriendlyName = "Web Set Get Farm Users Reponse Start", IsAdvanced = true)]
        Web_SetGetFarmUsersReponse_Start = 1406,

        [LogActionMetadata(EventTypeID = 7, GroupName = "GetFarmUsers", FriendlyName = "Web Set Get Farm Users Reponse End", IsAdvanced = true)]
        Web_SetGetFarmUsersReponse_End = 1407,
        #endregion Web Get Farm Users Class

        #region Web Set Farm User Class
        /// <summary>
        /// Web_ServiceCall_Start_SaveFarmUser and Web_ServiceCall_Complete_SaveFarmUser resolve to
        /// 1408 and 1409, and SetSaveFarmUserReponse with _End resolves to 1410 and 1411.
        /// </summary>
        [LogActionMetadata(EventTypeID = 7, GroupName = "SaveFarmUser", FriendlyName = "Web Save Farm User Before Call Gateway Method", IsAdvanced = true)]
        Web_SaveFarmUser_BeforeCallGatewayMethod = 1408,

        [LogActionMetadata(EventTypeID = 7, GroupName = "SaveFarmUser", FriendlyName = "Web Save Farm User Complete Process", IsEndProcessAction = true)]
        Web_SaveFarmUser_CompleteProcess = 1409,

        [LogActionMetadata(EventTypeID = 7, GroupName = "SaveFarmUser", FriendlyName = "Web Set Save Farm User Reponse Start", IsAdvanced = true)]
        Web_SetSaveFarmUserReponse_Start = 1410,

        [LogActionMetadata(EventTypeID = 7, GroupName = "SaveFarmUser", FriendlyName = "Web Set Save Farm User Reponse End", IsAdvanced = true)]
        Web_SetSaveFarmUserReponse_End = 1411,
        #endregion Web Set Farm User Class

        #region Web Delete Farm User Class
        /// <summary>
        /// Web_Service_DeleteFarmUser_BeforeCallGatewayMethod and
        /// Web_Service_DeleteFarmUser_CompleteProcess resolve to 1412 and 1413, and
        /// SetDeleteFarmUserReponse with _End resolves to 1414 and 1415.
        /// </summary>
        [LogActionMetadata(EventTypeID = 7, GroupName = "DeleteFarmUser", FriendlyName = "Web Delete Farm User Before Call Gateway Method", IsAdvanced = true)]
        Web_DeleteFarmUser_BeforeCallGatewayMethod = 1412,

        [LogActionMetadata(EventTypeID = 7, GroupName = "DeleteFarmUser", FriendlyName = "Web Delete Farm User Complete Process", IsEndProcessAction = true)]
        Web_DeleteFarmUser_CompleteProcess = 1413,

        [LogActionMetadata(EventTypeID = 7, GroupName = "DeleteFarmUser", FriendlyName = "Web Set Delete Farm User Reponse Start", IsAdvanced = true)]
        Web_SetDeleteFarmUserReponse_Start = 1414,

        [LogActionMetadata(EventTypeID = 7, GroupName = "DeleteFarmUser", FriendlyName = "Web Set Delete Farm User Reponse End", IsAdvanced = true)]
        Web_SetDeleteFarmUserReponse_End = 1415,
        #endregion Web Delete Farm User Class

        #region Web On Temp Reminder Msg Class
        /// <summary>
        /// GroupName "OnTempReminderMsg", used here and at 2456, differs from
        /// "OnTempReminderMsgShow" at 8006 and 9010, so these four codes do not form one group.
        /// SetTempReminderMsgReponse and its _End form resolve to 1416 and 1417.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnTempReminderMsg", FriendlyName = "Web Set Temp Reminder Msg Reponse Start", IsAdvanced = true)]
        Web_SetTempReminderMsgReponse_Start = 1416,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnTempReminderMsg", FriendlyName = "Web Set Temp Reminder Msg Reponse End", IsAdvanced = true)]
        Web_SetTempReminderMsgReponse_End = 1417,
        #endregion Web On Temp Reminder Msg Class

        #region Web Initialize VelvonoNet Class
        /// <summary>
        /// 1418 to 1421 map in order to
        /// Web_InitializeVelvonoNet_StartProcess_CallGateway_BeforeCallMethod,
        /// Web_InitializeVelvonoNet_StartProcess_CallGateway_AfterCallMethod,
        /// SetInitializeVelvonoNetReponse and SetInitializeVelvonoNetReponse_End.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "InitializeVelvonoNet", FriendlyName = "Web Initialize VelvonoNet Before Call Gateway Method", IsAdvanced = true)]
        Web_InitializeVelvonoNet_BeforeCallGatewayMethod = 1418,

        [LogActionMetadata(EventTypeID = 9, GroupName = "InitializeVelvonoNet", FriendlyName = "Web Initialize VelvonoNet Complete Process", IsEndProcessAction = true)]
        Web_InitializeVelvonoNet_CompleteProcess = 1419,

        [LogActionMetadata(EventTypeID = 9, GroupName = "InitializeVelvonoNet", FriendlyName = "Web Set Initialize VelvonoNet Reponse Start", IsAdvanced = true)]
        Web_SetInitializeVelvonoNetReponse_Start = 1420,

        [LogActionMetadata(EventTypeID = 9, GroupName = "InitializeVelvonoNet", FriendlyName = "Web Set Initialize VelvonoNet Reponse End", IsAdvanced = true)]
        Web_SetInitializeVelvonoNetReponse_End = 1421,
        #endregion Web Initialize VelvonoNet Class

        #region Web Get Farm Info
        /// <summary>
        /// CommRequestSent and CommResponseReceived in the last block resolve to 1422 and 1423, so
        /// a check against CommRequestSent is a check for the farm-info request code.
        /// SetGetFarmInfoReponse and its _End form resolve to 1424 and 1425.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetFarmInfo", FriendlyName = "Web Get Farm Info Before Call Gateway Method", IsAdvanced = true)]
        Web_GetFarmInfo_BeforeCallGatewayMethod = 1422,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetFarmInfo", FriendlyName = "Web Get Farm Info Complete Process", IsEndProcessAction = true)]
        Web_GetFarmInfo_CompleteProcess = 1423,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetFarmInfo", FriendlyName = "Web Set Get Farm Info Reponse Start", IsAdvanced = true)]
        Web_SetGetFarmInfoReponse_Start = 1424,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetFarmInfo", FriendlyName = "Web Set Get Farm Info Reponse End", IsAdvanced = true)]
        Web_SetGetFarmInfoReponse_End = 1425,
        #endregion Web Get Farm Info

        #region Web On Units Changed Class
        /// <summary>
        /// GroupName "OnUnitsChanged" joins 1426 and 1427 with 2466 and 8010.
        /// SetOnUnitsChangedReponse and its _End form resolve to 1426 and 1427.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnUnitsChanged", FriendlyName = "Web Set On Units Changed Reponse Start", IsAdvanced = true)]
        Web_SetOnUnitsChangedReponse_Start = 1426,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnUnitsChanged", FriendlyName = "Web Set On Units Changed Reponse End", IsAdvanced = true)]
        Web_SetOnUnitsChangedReponse_End = 1427,
        #endregion Web On Units Changed Class

        /// <summary>
        /// GroupName "OnScanProgress" joins 1428 and 1429 with 2470, 8105 and 9004. 1428 and 1429
        /// have no alternate name.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnScanProgress", FriendlyName = "Web Set Scan Progress Reponse Start", IsAdvanced = true)]
        Web_SetScanProgressReponse_Start = 1428,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnScanProgress", FriendlyName = "Web Set Scan Progress Reponse End", IsAdvanced = true)]
        Web_SetScanProgressReponse_End = 1429,

        /// <summary>
        /// SetGetHouseScanStatusReponse and SetGetHouseScanStatusReponse_End resolve to 1430 and
        /// 1431.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "GetHouseScanStatus", FriendlyName = "Web Set Get House Scan Status Reponse Start", IsAdvanced = true)]
        Web_SetGetHouseScanStatusReponse_Start = 1430,

        [LogActionMetadata(EventTypeID = 10, GroupName = "GetHouseScanStatus", FriendlyName = "Web Set Get House Scan Status Reponse End", IsAdvanced = true)]
        Web_SetGetHouseScanStatusReponse_End = 1431,

        /// <summary>
        /// Every collect code from 1432 to 1448 uses EventTypeID 10 and sets IsAdvanced, and none
        /// sets IsEndProcessAction. Process and ProcessComplete in the last block resolve to 1432
        /// and 1433, so comparing a value with Process matches this collect code.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetCollectData", FriendlyName = "Web Set Get Collect Data Start", IsAdvanced = true)]
        Web_Collect_GetCollectData_Start = 1432,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetCollectData", FriendlyName = "Web Set Get Collect Data End", IsAdvanced = true)]
        Web_Collect_GetCollectData_End = 1433,

        /// <summary>
        /// Collect_GetCollect_Reponse and Collect_GetCollect_Reponse_End resolve to 1434 and 1435.
        /// The log-record response pair further down maps the same way, to 1438 and 1439.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetCollect_Reponse", FriendlyName = "Web Set Get Collect Data Status Response Start", IsAdvanced = true)]
        Web_Collect_GetCollect_Reponse_Start = 1434,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetCollect_Reponse", FriendlyName = "Web Set Get Collect Data Status Response End", IsAdvanced = true)]
        Web_Collect_GetCollect_Reponse_End = 1435,

        /// <summary>
        /// DPA_WEB_COLLECT_GETLOGRECORD_BEFORE_CALL and DPA_WEB_COLLECT_GETLOGRECORD_AFTER_CALL
        /// resolve to 1436 and 1437.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetLogRecords", FriendlyName = "Web Set Get Collect Log Records Start", IsAdvanced = true)]
        Web_Collect_GetLogRecords_Start = 1436,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetLogRecords", FriendlyName = "Web Set Get Collect Log Records End", IsAdvanced = true)]
        Web_Collect_GetLogRecords_End = 1437,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetLogRecords_Reponse", FriendlyName = "Web Set Get Collect Log Records Response Start", IsAdvanced = true)]
        Web_Collect_GetLogRecords_Reponse_Start = 1438,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetLogRecords_Reponse", FriendlyName = "Web Set Get Collect Log Records Response End", IsAdvanced = true)]
        Web_Collect_GetLogRecords_Reponse_End = 1439,

        /// <summary>
        /// In save collect, the Response pair (1440 and 1441) is declared and numbered before the
        /// plain Start/End pair (1442 and 1443). Collect_SaveCollect_Response and its _End form
        /// resolve to 1440 and 1441.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_SaveCollect", FriendlyName = "Web Set Save Collect Response Start", IsAdvanced = true)]
        Web_Collect_SaveCollect_Response_Start = 1440,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_SaveCollect", FriendlyName = "Web Set Save Collect Response End", IsAdvanced = true)]
        Web_Collect_SaveCollect_Response_End = 1441,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_SaveCollect", FriendlyName = "Web Set Save Collect Start", IsAdvanced = true)]
        Web_Collect_SaveCollect_Start = 1442,

        /// <summary>
        /// 1443 has three names: Web_Collect_SaveCollect_End, Collect_SaveCollect and
        /// DPA_WEB_COLLECT_ADDREQUEST_COLLECT_AFTER_CALL. 1442 also answers to
        /// DPA_WEB_COLLECT_ADDREQUEST_COLLECT_BEFORE_CALL. Turning 1443 back into a name may give
        /// any of its three names.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_SaveCollect", FriendlyName = "Web Set Save Collect End", IsAdvanced = true)]
        Web_Collect_SaveCollect_End = 1443,

        /// <summary>
        /// SetCollectLogsResponse and SetCollectLogsResponse_End resolve to 1444 and 1445.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "SetCollectLogsResponse", FriendlyName = "Web Set Collect Logs Response Start", IsAdvanced = true)]
        Web_SetCollectLogsResponse_Start = 1444,

        [LogActionMetadata(EventTypeID = 10, GroupName = "SetCollectLogsResponse", FriendlyName = "Web Set Collect Logs Response End", IsAdvanced = true)]
        Web_SetCollectLogsResponse_End = 1445,

        /// <summary>
        /// Collect_DownloadFile_Response and Collect_DownloadFile_Response_End resolve to 1446 and
        /// 1447.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_DownloadFile_Response", FriendlyName = "Web Set Collect Download File Response Start", IsAdvanced = true)]
        Web_Collect_DownloadFile_Response_Start = 1446,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_DownloadFile_Response", FriendlyName = "Web Set Collect Download File Response End", IsAdvanced = true)]
        Web_Collect_DownloadFile_Response_End = 1447,

        /// <summary>
        /// 1448 has no matching End code in this band. Farm_UserGetStructre in the last block
        /// resolves to it, and GroupName "Collect_DownloadFile" also covers 9020 and 9021.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_DownloadFile", FriendlyName = "Web Set Collect Download File Start", IsAdvanced = true)]
        Web_Collect_DownloadFile_Start = 1448,

        /// <summary>
        /// 1449 and 1450 (SetSendToAllStatusReponse and _End) are the highest web codes below
        /// 13221; the gateway band starts at 2000.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSendToAllStatus", FriendlyName = "Web Set Send To All Status Response Start", IsAdvanced = true)]
        Web_SetSendToAllStatusReponse_Start = 1449,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSendToAllStatus", FriendlyName = "Web Set Send To All Status Response End", IsAdvanced = true)]
        Web_SetSendToAllStatusReponse_End = 1450,

        #endregion Web Server

        #region Gateway Class - 2000 - 2999
        #region Gateway Signal R
        /// <summary>
        /// 2000 uses EventTypeID 0 rather than the 9 used by 2001 and 2002, and it has no alternate
        /// name.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayControllerStatusChanged", FriendlyName = "Gateway Controller Status Changed", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_ControllerStatusChanged_BeforeSetResponse = 2000,

        /// <summary>
        /// 2001 and 2002 set neither IsAdvanced nor IsEndProcessAction. The last block maps
        /// clsMngIns_WebServerRequests_Gateway_CreateNewGatewayResponseObj to 2001 and
        /// clsMngIns_WebServerRequests_Gateway_CreateNewGatewayRequestObj to 2002.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "CreateNewGatewayResponse", FriendlyName = "Gateway Create New Gateway Response")]
        Gateway_CreateNewGatewayResponseObj = 2001,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CreateNewGatewayRequest", FriendlyName = "Create New Gateway Request")]
        Gateway_CreateNewGatewayRequestObj = 2002,

        /// <summary>
        /// GatewayStateChangedBeforeHubResponse resolves to 2010, which uses its own GroupName,
        /// "GatewayHubConnectionStateChanged".
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnectionStateChanged", FriendlyName = "Gateway hub Connection State Changed Before Set Response", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_hubConnection_StateChanged_BeforeSetResponse = 2010,

        /// <summary>
        /// Every code from 2100 to 2132 has EventTypeID 0 and sets both IsAdvanced and
        /// IsEndProcessAction, unlike the web-side hub codes at 801 to 932. 2100 has no alternate
        /// name. GatewayStateChangedBeforeHubStart, GatewayStateChangedAfterHubStart and
        /// HandleError resolve to 2101, 2102 and 2103.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Connection Before Wait Before Init", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_Init_BeforeWait = 2100,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Connection Before Init", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_Init_BeforeInit = 2101,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Connection After Init", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_Init_AfterInit = 2102,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Connection Init Exception", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_Init_Exception = 2103,

        /// <summary>
        /// 2110 to 2114 map in order to SignalrConStateChanged, SignalrConConnected,
        /// SignalrConStateChangedError, SignalrConError and SignalrConSlow.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR State Changed", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_StateChanged = 2110,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR State Changed - Connected", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_StateChanged_Connected = 2111,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR State Changed - Exception", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_StateChanged_Exception = 2112,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Connection Error - Exception", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_Connection_Error_Exception = 2113,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Connection Slow", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_Connection_Slow = 2114,

        /// <summary>
        /// 2120 to 2124 map in order to SignalrConClosed, SignalrConWaitingToReconnect,
        /// SignalrConStartedReconnect, SignalrConFinishedInitReconnect and
        /// SignalrConErrorOnInitReconnect.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Disconnected", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_Disconnected = 2120,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Reconnect Before Wait", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_Reconnect_BeforeWait = 2121,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Reconnect Before Wait", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_Reconnect_BeforeInit = 2122,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Reconnect Before Wait", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_Reconnect_AfterInit = 2123,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Reconnect Before Wait", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_Reconnect_Exception = 2124,

        /// <summary>
        /// 2131 and 2132 use their own GroupName, "GatewayHubConnectionTraceMessage".
        /// SignalR_TraceListenerClient resolves to 2131, and 2132 has no alternate name.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnectionTraceMessage", FriendlyName = "Gateway Hub Connection Trace Message", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_TraceMessageClient = 2131,

        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnectionTraceMessage", FriendlyName = "Gateway Hub Connection Trace Message - Exception ", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SignalR_TraceMessageClient_Exception = 2132,
        #endregion Gateway Signal R

        #region Gateway Login Class
        /// <summary>
        /// Gateway request handlers use three codes: *_Start (neither flag), *_Exception
        /// (IsEndProcessAction only) and *_BeforeSetResponse (both flags, except 2282). In the last
        /// block these appear as GATEWAY_*_START, GATEWAY_*_EXCEPTION and
        /// GATEWAY_*_BEFORE_USER_INFO, so GATEWAY_LOGIN_START, GATEWAY_LOGIN_EXCEPTION and
        /// GATEWAY_LOGIN_BEFORE_USER_INFO are 2200, 2201 and 2202.
        /// </summary>
        [LogActionMetadata(EventTypeID = 1, GroupName = "Login", FriendlyName = "Gateway User Login Request Started")]
        Gateway_Login_Start = 2200,

        [LogActionMetadata(EventTypeID = 1, GroupName = "Login", FriendlyName = "ERROR: On Gateway User Login", IsEndProcessAction = true)]
        Gateway_Login_Exception = 2201,

        [LogActionMetadata(EventTypeID = 1, GroupName = "Login", FriendlyName = "Gateway User Login Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_Login_BeforeSetResponse = 2202,
        #endregion Gateway Login Class

        #region Gateway Post Add User Connection Class
        /// <summary>
        /// For add and remove user connection, the Start and BeforeSetResponse codes use
        /// EventTypeID 0 while the Exception codes 2211 and 2221 use 5. The
        /// GATEWAY_ADD_USER_CONNECTION_* and GATEWAY_REMOVE_USER_CONNECTION_* names resolve to 2210
        /// to 2212 and 2220 to 2222.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "AddUserConnection", FriendlyName = "Gateway Add User Connection Start")]
        Gateway_AddUserConnection_Start = 2210,

        [LogActionMetadata(EventTypeID = 5, GroupName = "AddUserConnection", FriendlyName = "Gateway AddUser Connection Exception", IsEndProcessAction = true)]
        Gateway_AddUserConnection_Exception = 2211,

        [LogActionMetadata(EventTypeID = 0, GroupName = "AddUserConnection", FriendlyName = "Gateway Add User Connection Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_AddUserConnection_BeforeSetResponse = 2212,
        #endregion Gateway Post Add User Connection Class

        #region Gateway Remove User Connection Class
        [LogActionMetadata(EventTypeID = 0, GroupName = "RemoveUserConnection", FriendlyName = "Gateway Remove User Connection Start")]
        Gateway_RemoveUserConnection_Start = 2220,

        [LogActionMetadata(EventTypeID = 5, GroupName = "RemoveUserConnection", FriendlyName = "Gateway Remove User Connection Exception", IsEndProcessAction = true)]
        Gateway_RemoveUserConnection_Exception = 2221,

        [LogActionMetadata(EventTypeID = 0, GroupName = "RemoveUserConnection", FriendlyName = "Gateway Remove User Connection Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_RemoveUserConnection_BeforeSetResponse = 2222,
        #endregion Remove User Connection Class

        #region Gateway Save GatewayInfo Class
        /// <summary>
        /// 2230 to 2232 keep EventTypeID 11 on all three codes, the exception code included. They
        /// map to GATEWAY_SAVE_GATEWAY_INFO_START, _EXCEPTION and _BEFORE_USER_INFO.
        /// </summary>
        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveGatewayInfo", FriendlyName = "Gateway Save Gateway Info Start")]
        Gateway_SaveGatewayInfo_Start = 2230,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveGatewayInfo", FriendlyName = "Gateway Save Gateway Info Exception", IsEndProcessAction = true)]
        Gateway_SaveGatewayInfo_Exception = 2231,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveGatewayInfo", FriendlyName = "Gateway Save Gateway Info Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SaveGatewayInfo_BeforeSetResponse = 2232,
        #endregion Gateway Save GatewayInfo Class

        #region Gateway Get Menu Class
        /// <summary>
        /// Get menu, 2240 to 2242, keeps EventTypeID 9 on its exception code, whereas site
        /// controllers info just below puts 5 on 2251.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMenu", FriendlyName = "Gateway Get Menu Start")]
        Gateway_GetMenu_Start = 2240,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMenu", FriendlyName = "Gateway Get Menu Exception", IsEndProcessAction = true)]
        Gateway_GetMenu_Exception = 2241,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMenu", FriendlyName = "Gateway Get Menu Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_GetMenu_BeforeSetResponse = 2242,
        #endregion Gateway Get Menu Class

        #region Gateway Get Site Controllers Info Class
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSiteControllersInfo", FriendlyName = "Gateway Get Site Controllers Info Start")]
        Gateway_GetSiteControllersInfo_Start = 2250,

        [LogActionMetadata(EventTypeID = 5, GroupName = "GetSiteControllersInfo", FriendlyName = "Gateway Get Site Controllers Info Exception", IsEndProcessAction = true)]
        Gateway_GetSiteControllersInfo_Exception = 2251,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSiteControllersInfo", FriendlyName = "Gateway Get Site Controllers Info Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_GetSiteControllersInfo_BeforeSetResponse = 2252,
        #endregion Gateway Get Site Controllers Info Class

        #region Gateway Save Command Data Class
        /// <summary>
        /// Save command data (2260 to 2262) is numbered before get command data (2270 to 2272).
        /// This is the reverse of the web side, where get is 1141 and save is 1161. Both blocks
        /// keep their group's EventTypeID on the exception code.
        /// </summary>
        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveCommandData", FriendlyName = "Gateway Save Command Request Started")]
        Gateway_SaveCommandData_Start = 2260,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveCommandData", FriendlyName = "ERROR: On Gateway Save Command", IsEndProcessAction = true)]
        Gateway_SaveCommandData_Exception = 2261,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveCommandData", FriendlyName = "Gateway Save Command Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SaveCommandData_BeforeSetResponse = 2262,
        #endregion Gateway Save Command Data Class

        #region Gateway Get Command Data Class
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetCommandData", FriendlyName = "Gateway Command Request Started")]
        Gateway_GetCommandData_Start = 2270,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetCommandData", FriendlyName = "Gateway Get Command Data Exception", IsEndProcessAction = true)]
        Gateway_GetCommandData_Exception = 2271,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetCommandData", FriendlyName = "Gateway Command Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_GetCommandData_BeforeSetResponse = 2272,
        #endregion Gateway Get Command Data Class

        #region Gateway Get Min Max Value Class
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMinMaxValue", FriendlyName = "Gateway Get Min Max Value Start")]
        Gateway_GetMinMaxValue_Start = 2280,

        [LogActionMetadata(EventTypeID = 5, GroupName = "GetMinMaxValue", FriendlyName = "Gateway Get Min Max Value Exception", IsEndProcessAction = true)]
        Gateway_GetMinMaxValue_Exception = 2281,

        /// <summary>
        /// 2282 sets IsAdvanced but not IsEndProcessAction, unlike the other gateway
        /// *_BeforeSetResponse codes, so a check on IsEndProcessAction does not see this min/max
        /// request end. The GATEWAY_GET_MIN_MAX_VALUE_* names resolve to 2280 to 2282.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMinMaxValue", FriendlyName = "Gateway Get Min Max Value Request Ended", IsAdvanced = true)]
        Gateway_GetMinMaxValue_BeforeSetResponse = 2282,
        #endregion Gateway Get Min Max Value Class

        #region Gateway Check Validition Class
        /// <summary>
        /// The exception codes 2281, 2291, 2294, 2297, 2300 and 2303 use EventTypeID 5 instead of
        /// their group's 9.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "CheckValidition", FriendlyName = "Gateway Check Validition Start")]
        Gateway_CheckValidition_Start = 2290,

        [LogActionMetadata(EventTypeID = 5, GroupName = "CheckValidition", FriendlyName = "Gateway Check Validition Exception", IsEndProcessAction = true)]
        Gateway_CheckValidition_Exception = 2291,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CheckValidition", FriendlyName = "Gateway Check Validition Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_CheckValidition_BeforeSetResponse = 2292,
        #endregion Gateway Check Validition Class

        /// <summary>
        /// After 2290, the gateway codes step by one instead of by ten (2293, 2296, 2299, 2302),
        /// which fits confirm temp reminder, cancel send-to-all, restart computer and reset commbox
        /// between 2290 and 2310.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmTempReminder", FriendlyName = "Gateway Confirm Temp Reminder Start")]
        Gateway_ConfirmTempReminder_Start = 2293,

        [LogActionMetadata(EventTypeID = 5, GroupName = "ConfirmTempReminder", FriendlyName = "Gateway Confirm Temp Reminder Exception", IsEndProcessAction = true)]
        Gateway_ConfirmTempReminder_Exception = 2294,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmTempReminder", FriendlyName = "Gateway Confirm Temp Reminder Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_ConfirmTempReminder_BeforeSetResponse = 2295,

        #region Gateway Cancel Send To All Class
        [LogActionMetadata(EventTypeID = 9, GroupName = "CancelSendToAll", FriendlyName = "Gateway Cancel Send To All Start")]
        Gateway_CancelSendToAll_Start = 2296,

        [LogActionMetadata(EventTypeID = 5, GroupName = "CancelSendToAll", FriendlyName = "Gateway Cancel Send To All Exception", IsEndProcessAction = true)]
        Gateway_CancelSendToAll_Exception = 2297,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CancelSendToAll", FriendlyName = "Gateway Cancel Send To All Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_CancelSendToAll_BeforeSetResponse = 2298,
        #endregion Gateway Cancel Send To All Class

        #region Gateway Restart Computer Class
        [LogActionMetadata(EventTypeID = 9, GroupName = "RestartComputer", FriendlyName = "Gateway Restart Computer Start")]
        Gateway_RestartComputer_Start = 2299,

        [LogActionMetadata(EventTypeID = 5, GroupName = "RestartComputer", FriendlyName = "Gateway Restart Computer Exception", IsEndProcessAction = true)]
        Gateway_RestartComputer_Exception = 2300,

        [LogActionMetadata(EventTypeID = 9, GroupName = "RestartComputer", FriendlyName = "Gateway Restart Computer Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_RestartComputer_BeforeSetResponse = 2301,
        #endregion Gateway Restart Computer Class

        [LogActionMetadata(EventTypeID = 9, GroupName = "ResetCommbox", FriendlyName = "Gateway Reset Commbox Start")]
        Gateway_ResetCommbox_Start = 2302,

        [LogActionMetadata(EventTypeID = 5, GroupName = "ResetCommbox", FriendlyName = "Gateway Reset Commbox Exception", IsEndProcessAction = true)]
        Gateway_ResetCommbox_Exception = 2303,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ResetCommbox", FriendlyName = "Gateway Reset Commbox Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_ResetCommbox_BeforeSetResponse = 2304,

        /// <summary>
        /// 2310 to 2360 are the gateway's before-set-response codes for the On* change groups. All
        /// use EventTypeID 10, set IsAdvanced, and none sets IsEndProcessAction.
        /// gateway_MngIns_WebServerRequests_Gateway_OnAlarmChanged resolves to 2310.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnAlarmChanged", FriendlyName = "Gateway On Alarm Changed Before Set Response", IsAdvanced = true)]
        Gateway_clsRNBLAPI_Gateway_OnAlarmChanged_BeforeSetResponse = 2310,

        /// <summary>
        /// gateway_MngIns_WebServerRequests_Gateway_OnsystemStateChanged resolves to 2320, and
        /// gatewayMngIns_WebServerRequests_Gateway_OnControllerDTChanged resolves to 2330. The two
        /// prefixes differ by an underscore, so a text search on one prefix misses names with the
        /// other.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemStateChanged", FriendlyName = "Gateway On System State Changed Before Set Response", IsAdvanced = true)]
        Gateway_clsRNBLAPI_Gateway_OnSystemStateChanged_BeforeSetResponse = 2320,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnControllerDTChanged", FriendlyName = "Gateway On Controller Date Time Changed Before Set Response", IsAdvanced = true)]
        Gateway_clsRNBLAPI_Gateway_OnControllerDTChanged_BeforeSetResponse = 2330,

        /// <summary>
        /// gatewayMngIns_WebServerRequests_Gateway_OnMenuChange resolves to 2340.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnMenuChange", FriendlyName = "Gateway On MenuChange Before Set Response", IsAdvanced = true)]
        Gateway_clsRNBLAPI_Gateway_OnMenuChange_BeforeSetResponse = 2340,

        /// <summary>
        /// gateway_OnUnifiedDashboardDataChanged and gateway_OnUnifiedDashboardDataChanged2 resolve
        /// to 2350 and 2351.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnUnifiedDashboardDataChanged", FriendlyName = "Gateway On Unified Dashboard Data Changed Before Set Response", IsAdvanced = true)]
        Gateway_clsMngIns_WebServerRequests_Gateway_OnUnifiedDashboardDataChanged_BeforeSetResponse = 2350,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnUnifiedDashboardDataChanged", FriendlyName = "Gateway On Unified Dashboard Data Changed Before Set Response", IsAdvanced = true)]
        Gateway_OnUnifiedDashboardDataChanged_BeforeSetResponse_ComboxDate = 2351,

        /// <summary>
        /// clsMngIns_WebServerRequests_Gateway_OnHouseDashboardDataChanged resolves to 2352, and
        /// clsMngIns_WebServerRequests_Gateway_clsRNBLAPI_Gateway_OnHouseControllersInfoResponse
        /// resolves to 2353.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnHouseDashboardDataChanged", FriendlyName = "Gateway On House Dashboard Data Changed Before Set Response", IsAdvanced = true)]
        Gateway_clsMngIns_WebServerRequests_Gateway_OnHouseDashboardDataChanged_BeforeSetResponse = 2352,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnHouseDashboardDataChanged", FriendlyName = "Gateway On House Dashboard Data Changed Before Set Response", IsAdvanced = true)]
        Gateway_OnHouseDashboardDataChanged_BeforeSetResponse_ComboxDate = 2353,

        /// <summary>
        /// gatewayMngIns_WebServerRequests_Gateway_OnSystemNotification resolves to 2360.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemNotification", FriendlyName = "Gateway On System Notification Before Set Response", IsAdvanced = true)]
        Gateway_clsRNBLAPI_Gateway_OnSystemNotification_BeforeSetResponse = 2360,

        #region Gateway Update Server Gateway Time Gap
        /// <summary>
        /// The time-gap codes step by ten: 2370 (ServerGatewayTimeGap), 2380
        /// (SERVER_GATEWAY_TIME_GAP_START_RESPONSE), 2390 (SERVER_GATEWAY_TIME_GAP_END_RESPONSE)
        /// and 2400 (EXCEPTION_MESSAGE). Only 2380 leaves IsEndProcessAction out, and only 2400
        /// uses EventTypeID 5.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "UpdateServerGatewayTimeGap", FriendlyName = "Gateway Update Server Gateway Time Gap", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_UpdateServerGatewayTimeGap = 2370,

        [LogActionMetadata(EventTypeID = 0, GroupName = "UpdateServerGatewayTimeGap", FriendlyName = "Gateway Update Server Gateway Time Gap Start", IsAdvanced = true)]
        Gateway_UpdateServerGatewayTimeGap_Start = 2380,

        [LogActionMetadata(EventTypeID = 0, GroupName = "UpdateServerGatewayTimeGap", FriendlyName = "Gateway Update Server Gateway Time Gap End", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_UpdateServerGatewayTimeGap_End = 2390,

        [LogActionMetadata(EventTypeID = 5, GroupName = "UpdateServerGatewayTimeGap", FriendlyName = "Gateway Update Server Gateway Time Gap Exception", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_UpdateServerGatewayTimeGap_Exception = 2400,
        #endregion Gateway Update Server Gateway Time Gap

        #region Sched Task Manager Class
        /// <summary>
        /// 2410 sets neither flag while 2411 sets both, and their EventTypeIDs differ (5 and 7)
        /// even though they share a GroupName.
        /// </summary>
        [LogActionMetadata(EventTypeID = 5, GroupName = "ScheduledTasksManagerOnException", FriendlyName = "Gateway Scheduled Tasks Manager On Exception")]
        Gateway_ScheduledTasksManager_OnException = 2410,

        [LogActionMetadata(EventTypeID = 7, GroupName = "ScheduledTasksManagerOnException", FriendlyName = "Scheduled Tasks Manager OnException", IsEndProcessAction = true, IsAdvanced = true)]
        ScheduledTasksManager_OnException = 2411,
        #endregion Sched Task Manager Class

        #region SignalR Gateway Connected
        /// <summary>
        /// 2420 has no alternate name and shares EventTypeID 3 with 1311 and 1312.
        /// </summary>
        [LogActionMetadata(EventTypeID = 3, GroupName = "OnGatewayConnected", FriendlyName = "SignalR - Gateway Connected", IsEndProcessAction = true)]
        Gateway_Connected = 2420,
        #endregion SignalR Gateway Connected

        #region SignalR Gateway Disonnected
        /// <summary>
        /// 2430 is the only member with EventTypeID 4 and one of three that set HeaderText, which
        /// here equals its FriendlyName. It has no alternate name.
        /// </summary>
        [LogActionMetadata(EventTypeID = 4, GroupName = "OnGatewayDisconnected", FriendlyName = "SignalR - Gateway Disconnected", HeaderText = "SignalR - Gateway Disconnected", IsEndProcessAction = true)]
        Gateway_Disconnected = 2430,
        #endregion SignalR Gateway Disonnected

        #region Gateway Get Specific Request Event Logs Class
        /// <summary>
        /// 2431 to 2433 follow 2430 directly, and 2434 has no member. The
        /// GATEWAY_GET_SPECIFIC_REQUEST_EVENT_LOGS_* names resolve to these three codes.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSpecificRequestEventLogs", FriendlyName = "Gateway Get Specific Request Event Logs Start")]
        Gateway_GetSpecificRequestEventLogs_Start = 2431,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSpecificRequestEventLogs", FriendlyName = "Gateway Get Specific Request Event Logs Exception", IsEndProcessAction = true)]
        Gateway_GetSpecificRequestEventLogs_Exception = 2432,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSpecificRequestEventLogs", FriendlyName = "Gateway Get Specific Request Event Logs Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_GetSpecificRequestEventLogs_BeforeSetResponse = 2433,
        #endregion Gateway Get Specific Request Event Logs Class

        #region Gateway GetHouseData Class
        /// <summary>
        /// House data uses 2435 to 2437, named GATEWAY_GET_HOUSE_DATA_* in the last block; 2438 and
        /// 2439 have no member.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseData", FriendlyName = "Gateway Get House Data Start")]
        Gateway_GetHouseData_Start = 2435,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseData", FriendlyName = "Gateway Get House Data Exception", IsEndProcessAction = true)]
        Gateway_GetHouseData_Exception = 2436,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseData", FriendlyName = "Gateway Get House Data Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_GetHouseData_BeforeSetResponse = 2437,
        #endregion Gateway GetHouseData Class

        #region Gateway Logout Class
        /// <summary>
        /// Logout uses 2440 to 2442 with EventTypeID 2 throughout. GATEWAY_LOGOUT_START,
        /// GATEWAY_LOGOUT_EXCEPTION and GATEWAY_LOGOUT_BEFORE_USER_INFO resolve to these three
        /// codes.
        /// </summary>
        [LogActionMetadata(EventTypeID = 2, GroupName = "Logout", FriendlyName = "Gateway User Logout Request Started")]
        Gateway_Logout_Start = 2440,

        [LogActionMetadata(EventTypeID = 2, GroupName = "Logout", FriendlyName = "ERROR: On Gateway User Logout", IsEndProcessAction = true)]
        Gateway_Logout_Exception = 2441,

        [LogActionMetadata(EventTypeID = 2, GroupName = "Logout", FriendlyName = "Gateway User Logout Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_Logout_BeforeSetResponse = 2442,
        #endregion Gateway Logout Class

        #region Gateway Get Farm Users Class
        /// <summary>
        /// The farm-user blocks leave one value free after each: 2447 after get (2444 to 2446),
        /// 2451 after save (2448 to 2450) and 2455 after delete (2452 to 2454).
        /// </summary>
        [LogActionMetadata(EventTypeID = 7, GroupName = "GetFarmUsers", FriendlyName = "Gateway Get Farm Users Start")]
        Gateway_GetFarmUsers_Start = 2444,

        [LogActionMetadata(EventTypeID = 7, GroupName = "GetFarmUsers", FriendlyName = "Gateway Get Farm Users Exception", IsEndProcessAction = true)]
        Gateway_GetFarmUsers_Exception = 2445,

        [LogActionMetadata(EventTypeID = 7, GroupName = "GetFarmUsers", FriendlyName = "Gateway Get Farm Users Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_GetFarmUsers_BeforeSetResponse = 2446,
        #endregion Gateway Get Farm Users Class

        #region Gateway Save Farm User Class
        [LogActionMetadata(EventTypeID = 7, GroupName = "SaveFarmUser", FriendlyName = "Gateway Save Farm User Start")]
        Gateway_SaveFarmUser_Start = 2448,

        [LogActionMetadata(EventTypeID = 7, GroupName = "SaveFarmUser", FriendlyName = "Gateway Save Farm User Exception", IsEndProcessAction = true)]
        Gateway_SaveFarmUser_Exception = 2449,

        [LogActionMetadata(EventTypeID = 7, GroupName = "SaveFarmUser", FriendlyName = "Gateway Save Farm User Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_SaveFarmUser_BeforeSetResponse = 2450,
        #endregion Gateway Save Farm User Class

        #region Gateway Delete Farm User Class
        [LogActionMetadata(EventTypeID = 7, GroupName = "DeleteFarmUser", FriendlyName = "Gateway Delete Farm User Start")]
        Gateway_DeleteFarmUser_Start = 2452,

        [LogActionMetadata(EventTypeID = 7, GroupName = "DeleteFarmUser", FriendlyName = "Gateway Delete Farm User Exception", IsEndProcessAction = true)]
        Gateway_DeleteFarmUser_Exception = 2453,

        [LogActionMetadata(EventTypeID = 7, GroupName = "DeleteFarmUser", FriendlyName = "Gateway Delete Farm User Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_DeleteFarmUser_BeforeSetResponse = 2454,
        #endregion Gateway Delete Farm User Class

        #region Gateway On Temp Reminder Msg Show Class
        /// <summary>
        /// 2456 is the only gateway temp-reminder code. It sets IsEndProcessAction, unlike 2310 to
        /// 2360, and it has no alternate name.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnTempReminderMsg", FriendlyName = "Gateway On Temp Reminder Msg Show Request Before Set Response", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_clsRNBLAPI_Gateway_OnTempReminderMsgShow_BeforeSetResponse = 2456,
        #endregion Gateway On Temp Reminder Msg Show Class

        #region Gateway Initialize VelvonoNet class
        /// <summary>
        /// VelvonoNet initialization (2457 to 2459) and farm info (2460 to 2462) map to the
        /// GATEWAY_INITIALIZE_VELVONO_NET_* and GATEWAY_GET_FARM_INFO_* names.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "InitializeVelvonoNet", FriendlyName = "Gateway Initialize VelvonoNet Start")]
        Gateway_InitializeVelvonoNet_Start = 2457,

        [LogActionMetadata(EventTypeID = 9, GroupName = "InitializeVelvonoNet", FriendlyName = "Gateway Initialize VelvonoNet Exception", IsEndProcessAction = true)]
        Gateway_InitializeVelvonoNet_Exception = 2458,

        [LogActionMetadata(EventTypeID = 9, GroupName = "InitializeVelvonoNet", FriendlyName = "Gateway Initialize VelvonoNet Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_InitializeVelvonoNet_BeforeSetResponse = 2459,
        #endregion Gateway Initialize VelvonoNet class

        #region Gateway Get Farm Info class
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetFarmInfo", FriendlyName = "Gateway Get Farm Info Start")]
        Gateway_GetFarmInfo_Start = 2460,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetFarmInfo", FriendlyName = "Gateway Get Farm Info Exception", IsEndProcessAction = true)]
        Gateway_GetFarmInfo_Exception = 2461,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetFarmInfo", FriendlyName = "Gateway Get Farm Info Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_GetFarmInfo_BeforeSetResponse = 2462,
        #endregion Gateway Get Farm Info class

        /// <summary>
        /// House scan status uses 2463 to 2465. In the last block these are named
        /// GATEWAY_SCAN_STATUS_*, not with a GET_HOUSE prefix.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseScanStatus", FriendlyName = "Gateway Get House Scan Status Start")]
        Gateway_GetHouseScanStatus_Start = 2463,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseScanStatus", FriendlyName = "Gateway Get House Scan Status Exception", IsEndProcessAction = true)]
        Gateway_GetHouseScanStatus_Exception = 2464,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetHouseScanStatus", FriendlyName = "Gateway Get House Scan Status Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_GetHouseScanStatus_BeforeSetResponse = 2465,


        /// <summary>
        /// RNBL_API_Gateway_OnUnitsChanged resolves to 2466, which sets IsEndProcessAction; 2467 to
        /// 2469 have no member.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnUnitsChanged", FriendlyName = "Gateway OnUnitsChanged Request Ended", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_clsRNBLAPI_Gateway_OnUnitsChanged_BeforeSetResponse = 2466,

        /// <summary>
        /// RNBL_API_Gateway_OnScanProgress resolves to 2470, which leaves IsEndProcessAction out.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnScanProgress", FriendlyName = "Gateway On Scan Progress", IsAdvanced = true)]
        Gateway_clsRNBLAPI_Gateway_OnScanProgress = 2470,

        /// <summary>
        /// gateway_OnSendToAllShow resolves to 2471, the last gateway code before the service band
        /// at 2500.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSendToAllStatus", FriendlyName = "Gateway On Send To All Status Request Before Set Response", IsAdvanced = true, IsEndProcessAction = true)]
        Gateway_clsRNBLAPI_Gateway_OnSendToAllStatus_BeforeSetResponse = 2471,
        #endregion Gateway Class

        #region RNBL Service Class - 2500 - 2999
        /// <summary>
        /// Each service operation here gets up to four codes ten apart: Service Before/After
        /// (advanced) and Start/End (not advanced), and none sets IsEndProcessAction. For get
        /// command data, RnblServiceBeforeGetCommandData and RnblServiceAfterGetCommandData resolve
        /// to 2500 and 2510. GATEWAY_GET_COMMANDDATA_INIT_DATA and
        /// GATEWAY_GET_COMMANDDATA_RESULT_DATA resolve to 2520 and 2530.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetCommandData", FriendlyName = "RNBL Command Started", IsAdvanced = true)]
        RNBL_ServiceBeforeGetCommandData = 2500,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetCommandData", FriendlyName = "RNBL Command Ended", IsAdvanced = true)]
        RNBL_ServiceAfterGetCommandData = 2510,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetCommandData", FriendlyName = "Prepare RNBL Command Started")]
        RNBL_StartGetCommandData = 2520,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetCommandData", FriendlyName = "Prepare RNBL Command Ended")]
        RNBL_EndGetCommandData = 2530,

        /// <summary>
        /// Save command data repeats the pattern at 2600 to 2630, reached as
        /// RnblServiceBeforeSaveCommandData, RnblServiceAfterSaveCommandData,
        /// GATEWAY_SAVE_COMMANDDATA_INITIAL_DATA and GATEWAY_SAVE_COMMANDDATA_RETURN_DATA.
        /// </summary>
        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveCommandData", FriendlyName = "RNBL Save Command Started", IsAdvanced = true)]
        RNBL_ServiceBeforeSaveCommandData = 2600,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveCommandData", FriendlyName = "RNBL Save Command Ended", IsAdvanced = true)]
        RNBL_ServiceAfterSaveCommandData = 2610,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveCommandData", FriendlyName = "Prepare RNBL Save Command Started")]
        RNBL_StartSaveCommandData = 2620,

        [LogActionMetadata(EventTypeID = 11, GroupName = "SaveCommandData", FriendlyName = "Prepare RNBL Save Command Ended")]
        RNBL_EndSaveCommandData = 2630,

        /// <summary>
        /// Min/max value takes 2700 to 2730, reached as RnblServiceBeforeGetMinMaxValue,
        /// RnblServiceAfterGetMinMaxValue, GATEWAY_GET_MINMAXVALUE_INIT_DATA and
        /// GATEWAY_GET_MINMAXVALUE_RESULT_DATA.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMinMaxValue", FriendlyName = "RNBL Service Before Get Min Max Value", IsAdvanced = true)]
        RNBL_ServiceBeforeGetMinMaxValue = 2700,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMinMaxValue", FriendlyName = "RNBL Service After Get Min Max Value", IsAdvanced = true)]
        RNBL_ServiceAfterGetMinMaxValue = 2710,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMinMaxValue", FriendlyName = "RNBL Start Get Min Max Value")]
        RNBL_StartGetMinMaxValue = 2720,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetMinMaxValue", FriendlyName = "RNBL End Get Min Max Value")]
        RNBL_EndGetMinMaxValue = 2730,

        /// <summary>
        /// Validation takes 2800 to 2830, reached as RnblServiceBeforeCheckValidition,
        /// RnblServiceAfterCheckValidition, GATEWAY_CHECK_VALIDITION_INIT_DATA and
        /// GATEWAY_CHECK_VALIDITION_RESULT_DATA.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "CheckValidition", FriendlyName = "RNBL Service Before Check Validition", IsAdvanced = true)]
        RNBL_ServiceBeforeCheckValidition = 2800,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CheckValidition", FriendlyName = "RNBL Service After Check Validition", IsAdvanced = true)]
        RNBL_ServiceAfterCheckValidition = 2810,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CheckValidition", FriendlyName = "RNBL Start Check Validition")]
        RNBL_StartCheckValidition = 2820,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CheckValidition", FriendlyName = "RNBL End Check Validition")]
        RNBL_EndCheckValidition = 2830,

        /// <summary>
        /// Confirm temp reminder and cancel send-to-all step by one, 2831 to 2834 and 2835 to 2838,
        /// which fits them between 2830 and 2840. 2831 and 2832 have no alternate name, while 2833
        /// and 2834 become GATEWAY_CONFIRM_TEMP_REMINDER_INIT_DATA and _RESULT_DATA.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmTempReminder", FriendlyName = "RNBL Service Before Confirm Temp Reminder", IsAdvanced = true)]
        RNBL_ServiceBeforeConfirmTempReminder = 2831,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmTempReminder", FriendlyName = "RNBL Service After Confirm Temp Reminder", IsAdvanced = true)]
        RNBL_ServiceAfterConfirmTempReminder = 2832,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmTempReminder", FriendlyName = "RNBL Start Confirm Temp Reminder")]
        RNBL_StartConfirmTempReminder = 2833,

        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmTempReminder", FriendlyName = "RNBL End Confirm Temp Reminder")]
        RNBL_EndConfirmTempReminder = 2834,

        /// <summary>
        /// RnblServiceBeforeCancelSendToAll, RnblServiceAfterCancelSendToAll,
        /// GATEWAY_CANCEL_SENDTO_ALL_INIT_DATA and GATEWAY_CANCEL_SENDTO_ALL_RESULT_DATA resolve to
        /// 2835 to 2838 in that order.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "CancelSendToAll", FriendlyName = "RNBL Service Before Cancel Send To All", IsAdvanced = true)]
        RNBL_ServiceBeforeCancelSendToAll = 2835,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CancelSendToAll", FriendlyName = "RNBL Service After Cancel Send To All", IsAdvanced = true)]
        RNBL_ServiceAfterCancelSendToAll = 2836,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CancelSendToAll", FriendlyName = "RNBL Start Cancel Send To All")]
        RNBL_StartCancelSendToAll = 2837,

        [LogActionMetadata(EventTypeID = 9, GroupName = "CancelSendToAll", FriendlyName = "RNBL End Cancel Send To All")]
        RNBL_EndCancelSendToAll = 2838,

        /// <summary>
        /// Site controllers info has only the Before/After pair, 2840 and 2850, also reached as
        /// RnblServiceBeforeGetSiteControllersInfo and RnblServiceAfterGetSiteControllersInfo.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSiteControllersInfo", FriendlyName = "RNBL Service Before Get Site Controllers Info", IsAdvanced = true)]
        RNBL_ServiceBeforeGetSiteControllersInfo = 2840,

        [LogActionMetadata(EventTypeID = 9, GroupName = "GetSiteControllersInfo", FriendlyName = "RNBL Service After Check Get Site Controllers Info", IsAdvanced = true)]
        RNBL_ServiceAfterGetSiteControllersInfo = 2850,
        #endregion RNBL Service Class

        #region Exceptions - 3000 - 3999
        /// <summary>
        /// 3000 is the only code from 3000 to 4999, and GATEWAY_GENERAL_EXCEPTION_MESSAGE resolves
        /// to it.
        /// </summary>
        [LogActionMetadata(EventTypeID = 5, GroupName = "Exception", FriendlyName = "RNBL Invalid House Number Exception", IsEndProcessAction = true)]
        RNBL_InvalidHouseNumber_Exception = 3000,
        #endregion Exceptions

        #region Java Script - 5000 - 6000
        /// <summary>
        /// 5000 is the only code in its band and sets no IsEndProcessAction. DebugJsGlobals
        /// resolves to it.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "General", FriendlyName = "Get JsGlobals - ElapsedTime", IsAdvanced = true)]
        JsGlobals_GetJsGlobals_ElapsedTime = 5000,
        #endregion Java Script

        #region LorviNor
        /// <summary>
        /// 6000 and 6001 set only IsEndProcessAction, leaving every other property at the attribute
        /// type's default. LorviNorInvalidUdpFileVersion and LorviNorInvalidUdpFile resolve to 6000
        /// and 6001.
        /// </summary>
        [LogActionMetadata(IsEndProcessAction = true)]
        LorviNor_InvalidUdpFileVersionString = 6000,

        [LogActionMetadata(IsEndProcessAction = true)]
        LorviNor_InvalidUdpFile = 6001,
        #endregion LorviNor

        #region Touch - 8000 - 9000
        #region RNBL Events in Touch - 8000 - 8999
        #region General
        /// <summary>
        /// Every Touch_RNBL_Event_* code (8000 to 8012 and 8105) uses EventTypeID 10 and sets both
        /// flags. None of them has an alternate name, so they are reached only by these names.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnTouchReady", FriendlyName = "Touch RNBL Event On Touch Ready", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnTouchReady = 8000,

        /// <summary>
        /// GroupName "OnSystemNotification" on 8001, 8011 and 8012 is the same one the web and
        /// gateway notification codes use, so a group view mixes codes from all three sides.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemNotification", FriendlyName = "Touch RNBL Event On System Notification", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnSystemNotification = 8001,
        #endregion General

        #region OnSystemStateChanged
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemStateChanged", FriendlyName = "Touch RNBL Event On System State Changed", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnSystemStateChanged = 8002,
        #endregion OnSystemStateChanged

        #region OnMenuChange
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnMenuChange", FriendlyName = "Touch RNBL Event On Menu Change", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnMenuChange = 8003,
        #endregion OnMenuChange

        #region OnControllerDTChanged
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnControllerDTChanged", FriendlyName = "Touch RNBL Event On Controller DT Changed", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnControllerDTChanged = 8004,
        #endregion OnControllerDTChanged

        #region OnAlarmChanged
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnAlarmChanged", FriendlyName = "Touch RNBL Event On Alarm Changed", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnAlarmChanged = 8005,
        #endregion OnAlarmChanged

        #region OnTempReminderMsgShow
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnTempReminderMsgShow", FriendlyName = "Touch RNBL Event On Temp Reminder Msg Show", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnTempReminderMsgShow = 8006,
        #endregion OnTempReminderMsgShow

        #region OnSwitchesChanged
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSwitchesChanged", FriendlyName = "Touch RNBL Event On Switches Changed", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnSwitchesChanged = 8007,
        #endregion OnSwitchesChanged

        #region OnSystemLockedOK
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemLockedOK", FriendlyName = "Touch RNBL Event On System Locked OK", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnSystemLockedOK = 8008,
        #endregion OnSystemLockedOK

        #region OnSystemUnLockedOK
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemUnLockedOK", FriendlyName = "Touch RNBL Event On System UnLocked OK", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnSystemUnLockedOK = 8009,
        #endregion OnSystemUnLockedOK

        #region OnUnitsChanged
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnUnitsChanged", FriendlyName = "Touch RNBL Event On Units Changed", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnUnitsChanged = 8010,
        #endregion OnUnitsChanged

        #region Disconnect and initialize again
        /// <summary>
        /// 8011 and 8012 form a before/after pair on the same GroupName as 8001. Values 8013 to
        /// 8099 have no member.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemNotification", FriendlyName = "Touch RNBL Event On System Notification - DisconnectionComplete - Before call InitController", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnSystemNotification_DisconnectionComplete_BeforeCall_InitController = 8011,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemNotification", FriendlyName = "Touch RNBL Event On System Notification - DisconnectionComplete - After call InitController", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnSystemNotification_DisconnectionComplete_AfterCall_InitController = 8012,
        #endregion Disconnect and initialize again
        #endregion RNBL Events in Touch

        #region Schedule task keep alive watchdog - 8100 - 8199
        /// <summary>
        /// The keep-alive codes 8100 to 8104 share GroupName "OnKeepAlive", use EventTypeID 10, set
        /// both flags and have no alternate names.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnKeepAlive", FriendlyName = "Schedule task keep alive watchdog - RNBL OnKeepAlive Event", IsEndProcessAction = true, IsAdvanced = true)]
        ScheduleTaskKeepAliveWatchdog_RNBLOnKeepAlive = 8100,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnKeepAlive", FriendlyName = "Schedule task keep alive watchdog - RNBL OnKeepAlive Event - Exception", IsEndProcessAction = true, IsAdvanced = true)]
        ScheduleTaskKeepAliveWatchdog_RNBLOnKeepAlive_Exception = 8101,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnKeepAlive", FriendlyName = "Schedule task keep alive watchdog - Before Call Shutdown BNBL", IsEndProcessAction = true, IsAdvanced = true)]
        ScheduleTaskKeepAliveWatchdog_BeforeCallShutdown = 8102,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnKeepAlive", FriendlyName = "Schedule task keep alive watchdog - Before Call Shutdown BNBL", IsEndProcessAction = true, IsAdvanced = true)]
        ScheduleTaskKeepAliveWatchdog_AfterCallShutdown = 8103,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnKeepAlive", FriendlyName = "Schedule task keep alive watchdog - Exception", IsEndProcessAction = true, IsAdvanced = true)]
        ScheduleTaskKeepAliveWatchdog_Exception = 8104,
        #endregion Schedule task keep alive watchdog
        #endregion Touch - 8000

        #region New Events After Removing "ThreadTimersKeeper" Class
        /// <summary>
        /// 8105 follows the keep-alive codes directly even though it is a scan-progress code. Its
        /// GroupName "OnScanProgress" links it with 1428, 2470 and 9004.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnScanProgress", FriendlyName = "Touch RNBL Event On Scan Progress", IsEndProcessAction = true, IsAdvanced = true)]
        Touch_RNBL_Event_OnScanProgress = 8105,
        #endregion

        #region Gateway RNBL - 9000 - 9100
        /// <summary>
        /// 9000 to 9003 map to RNBLEventOnSiteControllersReadyStart,
        /// RNBLEventOnSiteControllersReadyHousesFound, RNBLEventOnSiteControllersReadyEmptyFarm and
        /// RNBLEventOnSiteControllersReadyEnd. Every code from 9000 to 9023 uses EventTypeID 10 and
        /// sets both flags.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSiteControllersReady", FriendlyName = "Gateway RNBL Event On Site Controllers Ready Start", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnSiteControllersReady_Start = 9000,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSiteControllersReady", FriendlyName = "Gateway RNBL Event On Site Controllers Ready Houses Found", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnSiteControllersReady_HousesFound = 9001,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSiteControllersReady", FriendlyName = "Gateway RNBL Event On Site Controllers Ready Empty Farm", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnSiteControllersReady_EmptyFarm = 9002,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSiteControllersReady", FriendlyName = "Gateway RNBL Event On Site Controllers Ready End", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnSiteControllersReady_End = 9003,

        /// <summary>
        /// 9004 to 9010 map to RNBLEventOnScanProgress, RNBLEventOnSystemNotification,
        /// RNBLEventOnSystemStateChanged and RNBLEventOnMenuChange, then RNBLEventOnAlarmChanged
        /// (9009) and RNBLEventOnTempReminderMsgShow (9010). 9008 has no alternate name.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnScanProgress", FriendlyName = "Gateway RNBL Event On Scan Progress", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnScanProgress = 9004,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemNotification", FriendlyName = "Gateway RNBL Event On System Notification", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnSystemNotification = 9005,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSystemStateChanged", FriendlyName = "Gateway RNBL Event On System State Changed", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnSystemStateChanged = 9006,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnMenuChange", FriendlyName = "Gateway RNBL Event On Menu Change", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnMenuChange = 9007,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnControllerDTChanged", FriendlyName = "Gateway RNBL Event On Controller DT Changed", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnControllerDTChanged = 9008,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnAlarmChanged", FriendlyName = "Gateway RNBL Event On Alarm Changed", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnAlarmChanged = 9009,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnTempReminderMsgShow", FriendlyName = "Gateway RNBL Event On Temp Reminder Msg Show", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnTempReminderMsgShow = 9010,

        /// <summary>
        /// The gateway collect codes 9011 to 9021 set IsEndProcessAction on their Start codes too,
        /// unlike the Start codes of the gateway requests at 2200 to 2465.
        /// COLLECT_GET_COLLECT_START_BEFORE_USER_INFO and COLLECT_GET_COLLECT_EXCEPTION resolve to
        /// 9011 and 9012; 9013 has no alternate name.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetCollectData", FriendlyName = "Gateway Set Get Collect Data Status Response Start", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_Collect_GetCollectData_Start = 9011,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetCollectData", FriendlyName = "Gateway Set Get Collect Data Status Response Exception", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_Collect_GetCollectData_Exception = 9012,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetCollectData", FriendlyName = "Gateway Set Get Collect Data Status Response End", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_Collect_GetCollectData_End = 9013,

        /// <summary>
        /// Log records have only Start and Exception codes, 9014 and 9015, reached as
        /// COLLECT_GET_LOG_RECORDS_START_BEFORE_USER_INFO and COLLECT_GET_LOG_RECORDS_EXCEPTION.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetLogRecords", FriendlyName = "Gateway Set Get Collect Log Records Status Response Start", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_Collect_GetLogRecords_Start = 9014,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_GetLogRecords", FriendlyName = "Gateway Set Get Collect Log Records Status Response Exception", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_Collect_GetLogRecords_Exception = 9015,

        /// <summary>
        /// Save collect uses 9016 to 9018, and the COLLECT_SAVE_COLLECT_* names cover only 9016 and
        /// 9017.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_SaveCollect", FriendlyName = "Gateway Set Save Collect Start", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_Collect_SaveCollect_Start = 9016,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_SaveCollect", FriendlyName = "Gateway Set Save Collect Exception", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_Collect_SaveCollect_Exception = 9017,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_SaveCollect", FriendlyName = "Gateway Set Save Collect End", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_Collect_SaveCollect_End = 9018,

        /// <summary>
        /// 9019 uses GroupName "ClsSvc_Collect_OnDataCollectStateChanged", which no other member
        /// shares. It is also the value of the alternate name Unknown.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "ClsSvc_Collect_OnDataCollectStateChanged", FriendlyName = "Gateway Set Collect Log Records Push Start", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_Collect_OnDataCollectStateChanged_BeforeSetResponse = 9019,

        /// <summary>
        /// COLLECT_DOWNLOAD_FILE_START_BEFORE_USER_INFO and COLLECT_DOWNLOAD_FILE_EXCEPTION resolve
        /// to 9020 and 9021.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_DownloadFile", FriendlyName = "Gateway Set Collect Download File Start", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_Collect_DownloadFile_Start = 9020,

        [LogActionMetadata(EventTypeID = 10, GroupName = "Collect_DownloadFile", FriendlyName = "Gateway Set Collect Download File Exception", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_Collect_DownloadFile_Exception = 9021,

        /// <summary>
        /// RNBLEventOnSiteMappingChange and RNBLEventSendToAllStatus resolve to 9022 and 9023, the
        /// highest values below the 13221 band.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSiteMappingChange", FriendlyName = "Gateway RNBL Event On Site Mapping Change", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnSiteMappingChange = 9022,

        [LogActionMetadata(EventTypeID = 10, GroupName = "OnSendToAllStatus", FriendlyName = "Gateway RNBL Event On Send To All Status", IsEndProcessAction = true, IsAdvanced = true)]
        Gateway_RNBL_Event_OnSendToAllStatus = 9023,
        #endregion Gateway RNBL

        #region The names the DalraZo core, gateway, web application and web site log by: the member each means, the rest from 20000 up
        /// <summary>
        /// Each name from here either takes an earlier member's value by naming it, so it compiles
        /// to the same constant and carries no attribute, or has its own attribute and a new value.
        /// The names run in character-code order, capitals before lowercase. Each new value equals
        /// 20000 plus the member's zero-based place in the block: this line is place 0, and
        /// GATEWAY_CONFIRM_WARNING_INIT_DATA, at place 56, is 20056. The values are written out, so
        /// adding a name shifts no existing value.
        /// </summary>
        COLLECT_DOWNLOAD_FILE_EXCEPTION = Gateway_Collect_DownloadFile_Exception,
        COLLECT_DOWNLOAD_FILE_START_BEFORE_USER_INFO = Gateway_Collect_DownloadFile_Start,
        COLLECT_GET_COLLECT_EXCEPTION = Gateway_Collect_GetCollectData_Exception,
        COLLECT_GET_COLLECT_START_BEFORE_USER_INFO = Gateway_Collect_GetCollectData_Start,
        COLLECT_GET_LOG_RECORDS_EXCEPTION = Gateway_Collect_GetLogRecords_Exception,
        COLLECT_GET_LOG_RECORDS_START_BEFORE_USER_INFO = Gateway_Collect_GetLogRecords_Start,
        COLLECT_SAVE_COLLECT_EXCEPTION = Gateway_Collect_SaveCollect_Exception,
        COLLECT_SAVE_COLLECT_START_BEFORE_USER_INFO = Gateway_Collect_SaveCollect_Start,
        CheckValiditionWeb_BeforeCallGatewayMethod = Web_RNBL_CheckValidition_BeforeCallGatewayMethod,
        CheckValiditionWeb_CompleteProcess = Web_RNBL_CheckValidition_CompleteProcess,
        /// <summary>
        /// Client and Js_Client_Log_Entry are both 5, so a switch cannot have a case label for
        /// each: two case labels with the same constant do not compile. The same rule holds for any
        /// name in this block and the member it names.
        /// </summary>
        Client = Js_Client_Log_Entry,
        Collect_DownloadFile_Response = Web_Collect_DownloadFile_Response_Start,
        Collect_DownloadFile_Response_End = Web_Collect_DownloadFile_Response_End,
        Collect_GetCollect_Reponse = Web_Collect_GetCollect_Reponse_Start,
        Collect_GetCollect_Reponse_End = Web_Collect_GetCollect_Reponse_End,
        Collect_GetLogRecords_Reponse = Web_Collect_GetLogRecords_Reponse_Start,
        Collect_GetLogRecords_Reponse_End = Web_Collect_GetLogRecords_Reponse_End,
        Collect_SaveCollect = Web_Collect_SaveCollect_End,
        Collect_SaveCollect_Response = Web_Collect_SaveCollect_Response_Start,
        Collect_SaveCollect_Response_End = Web_Collect_SaveCollect_Response_End,
        CommRequestSent = Web_GetFarmInfo_BeforeCallGatewayMethod,
        CommResponseReceived = Web_GetFarmInfo_CompleteProcess,
        DEBUG_WEB_GETHOUSEDATA = Web_GetHouseData_BeforeCallGatewayMethod,
        DEBUG_WEB_GETHOUSEDATA_COMPLETE = Web_GetHouseData_CompleteProcess,
        DEBUG_WEB_GET_FARM_USERS = Web_GetFarmUsers_BeforeCallGatewayMethod,
        DEBUG_WEB_GET_FARM_USERS_COMPLETE = Web_GetFarmUsers_CompleteProcess,
        DPA_WEB_COLLECT_ADDREQUEST_COLLECT_AFTER_CALL = Web_Collect_SaveCollect_End,
        DPA_WEB_COLLECT_ADDREQUEST_COLLECT_BEFORE_CALL = Web_Collect_SaveCollect_Start,
        DPA_WEB_COLLECT_GETLOGRECORD_AFTER_CALL = Web_Collect_GetLogRecords_End,
        DPA_WEB_COLLECT_GETLOGRECORD_BEFORE_CALL = Web_Collect_GetLogRecords_Start,
        DebugJsGlobals = JsGlobals_GetJsGlobals_ElapsedTime,
        /// <summary>
        /// EXCEPTION_MESSAGE is 2400, so it matches only the time-gap exception code, not
        /// General_Exception (1, also ExceptionOccur) or 921 (Exception).
        /// </summary>
        EXCEPTION_MESSAGE = Gateway_UpdateServerGatewayTimeGap_Exception,
        /// <summary>
        /// Empty and NONE both resolve to None, so together with General there are five names for
        /// 0. Enum.Parse with ignoreCase set matches "none" to both None and NONE, and gives 0
        /// either way.
        /// </summary>
        Empty = None,
        EventEcho = Web_SetOnUnifiedDashboardDataChangedReponse_BeforeSendToClient_ComboxDate,
        /// <summary>
        /// Exception resolves to 921 and ExceptionNoElmah to 922, both in the hub band with
        /// GroupName "SignalR". The name does not hide System.Exception, because it is only reached
        /// as eLogActionType.Exception.
        /// </summary>
        Exception = Web_LogSignalR_ServerEvent_Exception,
        ExceptionNoElmah = Web_LogSignalR_ServerEvent_Exception_OnBaseMethod,
        ExceptionOccur = General_Exception,
        /// <summary>
        /// Farm_UserGetStructre resolves to 1448, the collect download start code.
        /// </summary>
        Farm_UserGetStructre = Web_Collect_DownloadFile_Start,
        GATEWAY_ADD_USER_CONNECTION_BEFORE_USER_INFO = Gateway_AddUserConnection_BeforeSetResponse,
        GATEWAY_ADD_USER_CONNECTION_EXCEPTION = Gateway_AddUserConnection_Exception,
        GATEWAY_ADD_USER_CONNECTION_START = Gateway_AddUserConnection_Start,
        /// <summary>
        /// GATEWAY_CANCEL_SENDTO_ALL_* (2837 and 2838) and GATEWAY_CANCEL_SEND_TO_ALL_* (2296 to
        /// 2298) differ by one underscore but point to service codes and gateway codes
        /// respectively.
        /// </summary>
        GATEWAY_CANCEL_SENDTO_ALL_INIT_DATA = RNBL_StartCancelSendToAll,
        GATEWAY_CANCEL_SENDTO_ALL_RESULT_DATA = RNBL_EndCancelSendToAll,
        GATEWAY_CANCEL_SEND_TO_ALL_BEFORE_USER_INFO = Gateway_CancelSendToAll_BeforeSetResponse,
        GATEWAY_CANCEL_SEND_TO_ALL_EXCEPTION = Gateway_CancelSendToAll_Exception,
        GATEWAY_CANCEL_SEND_TO_ALL_START = Gateway_CancelSendToAll_Start,
        GATEWAY_CHECK_VALIDITION_BEFORE_USER_INFO = Gateway_CheckValidition_BeforeSetResponse,
        GATEWAY_CHECK_VALIDITION_EXCEPTION = Gateway_CheckValidition_Exception,
        GATEWAY_CHECK_VALIDITION_INIT_DATA = RNBL_StartCheckValidition,
        GATEWAY_CHECK_VALIDITION_RESULT_DATA = RNBL_EndCheckValidition,
        GATEWAY_CHECK_VALIDITION_START = Gateway_CheckValidition_Start,
        GATEWAY_CONFIRM_TEMP_REMINDER_BEFORE_USER_INFO = Gateway_ConfirmTempReminder_BeforeSetResponse,
        GATEWAY_CONFIRM_TEMP_REMINDER_EXCEPTION = Gateway_ConfirmTempReminder_Exception,
        GATEWAY_CONFIRM_TEMP_REMINDER_INIT_DATA = RNBL_StartConfirmTempReminder,
        GATEWAY_CONFIRM_TEMP_REMINDER_RESULT_DATA = RNBL_EndConfirmTempReminder,
        GATEWAY_CONFIRM_TEMP_REMINDER_START = Gateway_ConfirmTempReminder_Start,
        /// <summary>
        /// GATEWAY_CONFIRM_WARNING_INIT_DATA, _RESULT_DATA and _START (20056 to 20058) are new
        /// codes with GroupName "ConfirmWarning" and EventTypeID 9. Their own attributes give them
        /// metadata, unlike the alternate names around them.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmWarning", FriendlyName = "RNBL Start Confirm Warning")]
        GATEWAY_CONFIRM_WARNING_INIT_DATA = 20056,
        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmWarning", FriendlyName = "RNBL End Confirm Warning")]
        GATEWAY_CONFIRM_WARNING_RESULT_DATA = 20057,
        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmWarning", FriendlyName = "Gateway Confirm Warning Start")]
        GATEWAY_CONFIRM_WARNING_START = 20058,
        GATEWAY_DELETE_FARM_USER_BEFORE_USER_INFO = Gateway_DeleteFarmUser_BeforeSetResponse,
        GATEWAY_DELETE_FARM_USER_EXCEPTION = Gateway_DeleteFarmUser_Exception,
        GATEWAY_DELETE_FARM_USER_START = Gateway_DeleteFarmUser_Start,
        /// <summary>
        /// GATEWAY_GENERAL_EXCEPTION_MESSAGE is 3000, the same value as
        /// RNBL_InvalidHouseNumber_Exception.
        /// </summary>
        GATEWAY_GENERAL_EXCEPTION_MESSAGE = RNBL_InvalidHouseNumber_Exception,
        GATEWAY_GET_COMMANDDATA_INIT_DATA = RNBL_StartGetCommandData,
        GATEWAY_GET_COMMANDDATA_RESULT_DATA = RNBL_EndGetCommandData,
        GATEWAY_GET_COMMAND_DATA_BEFORE_USER_INFO = Gateway_GetCommandData_BeforeSetResponse,
        GATEWAY_GET_COMMAND_DATA_EXCEPTION = Gateway_GetCommandData_Exception,
        GATEWAY_GET_COMMAND_DATA_START = Gateway_GetCommandData_Start,
        GATEWAY_GET_FARM_INFO_BEFORE_USER_INFO = Gateway_GetFarmInfo_BeforeSetResponse,
        GATEWAY_GET_FARM_INFO_EXCEPTION = Gateway_GetFarmInfo_Exception,
        GATEWAY_GET_FARM_INFO_START = Gateway_GetFarmInfo_Start,
        GATEWAY_GET_FARM_USERS_BEFORE_USER_INFO = Gateway_GetFarmUsers_BeforeSetResponse,
        GATEWAY_GET_FARM_USERS_EXCEPTION = Gateway_GetFarmUsers_Exception,
        GATEWAY_GET_FARM_USERS_START = Gateway_GetFarmUsers_Start,
        GATEWAY_GET_HOUSE_DATA_BEFORE_USER_INFO = Gateway_GetHouseData_BeforeSetResponse,
        GATEWAY_GET_HOUSE_DATA_EXCEPTION = Gateway_GetHouseData_Exception,
        GATEWAY_GET_HOUSE_DATA_START = Gateway_GetHouseData_Start,
        GATEWAY_GET_MENU_BEFORE_USER_INFO = Gateway_GetMenu_BeforeSetResponse,
        GATEWAY_GET_MENU_EXCEPTION = Gateway_GetMenu_Exception,
        GATEWAY_GET_MENU_START = Gateway_GetMenu_Start,
        GATEWAY_GET_MINMAXVALUE_INIT_DATA = RNBL_StartGetMinMaxValue,
        GATEWAY_GET_MINMAXVALUE_RESULT_DATA = RNBL_EndGetMinMaxValue,
        GATEWAY_GET_MIN_MAX_VALUE_BEFORE_USER_INFO = Gateway_GetMinMaxValue_BeforeSetResponse,
        GATEWAY_GET_MIN_MAX_VALUE_EXCEPTION = Gateway_GetMinMaxValue_Exception,
        GATEWAY_GET_MIN_MAX_VALUE_START = Gateway_GetMinMaxValue_Start,
        GATEWAY_GET_SITE_CONTROLLERS_INFO_BEFORE_USER_INFO = Gateway_GetSiteControllersInfo_BeforeSetResponse,
        GATEWAY_GET_SITE_CONTROLLERS_INFO_EXCEPTION = Gateway_GetSiteControllersInfo_Exception,
        GATEWAY_GET_SITE_CONTROLLERS_INFO_START = Gateway_GetSiteControllersInfo_Start,
        GATEWAY_GET_SPECIFIC_REQUEST_EVENT_LOGS_BEFORE_USER_INFO = Gateway_GetSpecificRequestEventLogs_BeforeSetResponse,
        GATEWAY_GET_SPECIFIC_REQUEST_EVENT_LOGS_EXCEPTION = Gateway_GetSpecificRequestEventLogs_Exception,
        GATEWAY_GET_SPECIFIC_REQUEST_EVENT_LOGS_START = Gateway_GetSpecificRequestEventLogs_Start,
        GATEWAY_INITIALIZE_VELVONO_NET_BEFORE_USER_INFO = Gateway_InitializeVelvonoNet_BeforeSetResponse,
        GATEWAY_INITIALIZE_VELVONO_NET_EXCEPTION = Gateway_InitializeVelvonoNet_Exception,
        GATEWAY_INITIALIZE_VELVONO_NET_START = Gateway_InitializeVelvonoNet_Start,
        GATEWAY_LOGIN_BEFORE_USER_INFO = Gateway_Login_BeforeSetResponse,
        GATEWAY_LOGIN_EXCEPTION = Gateway_Login_Exception,
        GATEWAY_LOGIN_START = Gateway_Login_Start,
        GATEWAY_LOGOUT_BEFORE_USER_INFO = Gateway_Logout_BeforeSetResponse,
        GATEWAY_LOGOUT_EXCEPTION = Gateway_Logout_Exception,
        GATEWAY_LOGOUT_REQUEST = Web_Logout_BeforeCallGatewayMethod,
        GATEWAY_LOGOUT_START = Gateway_Logout_Start,
        GATEWAY_REMOVE_USER_CONNECTION_BEFORE_USER_INFO = Gateway_RemoveUserConnection_BeforeSetResponse,
        GATEWAY_REMOVE_USER_CONNECTION_EXCEPTION = Gateway_RemoveUserConnection_Exception,
        GATEWAY_REMOVE_USER_CONNECTION_START = Gateway_RemoveUserConnection_Start,
        GATEWAY_RESET_COMMBOX_BEFORE_USER_INFO = Gateway_ResetCommbox_BeforeSetResponse,
        GATEWAY_RESET_COMMBOX_EXCEPTION = Gateway_ResetCommbox_Exception,
        GATEWAY_RESET_COMMBOX_START = Gateway_ResetCommbox_Start,
        GATEWAY_RESTART_COMPUTER_BEFORE_USER_INFO = Gateway_RestartComputer_BeforeSetResponse,
        GATEWAY_RESTART_COMPUTER_EXCEPTION = Gateway_RestartComputer_Exception,
        GATEWAY_RESTART_COMPUTER_START = Gateway_RestartComputer_Start,
        /// <summary>
        /// Sorting by name puts AFTER_CALL before BEFORE_CALL, so the After code gets the lower
        /// value: 20110 against 20111. Both use GroupName "RNBLService" and set IsAdvanced.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "RNBLService", FriendlyName = "RNBL Service After Call", IsAdvanced = true)]
        GATEWAY_RNBL_SERVICE_AFTER_CALL = 20110,
        [LogActionMetadata(EventTypeID = 9, GroupName = "RNBLService", FriendlyName = "RNBL Service Before Call", IsAdvanced = true)]
        GATEWAY_RNBL_SERVICE_BEFORE_CALL = 20111,
        GATEWAY_SAVE_COMMANDDATA_INITIAL_DATA = RNBL_StartSaveCommandData,
        GATEWAY_SAVE_COMMANDDATA_RETURN_DATA = RNBL_EndSaveCommandData,
        GATEWAY_SAVE_COMMAND_DATA_BEFORE_USER_INFO = Gateway_SaveCommandData_BeforeSetResponse,
        GATEWAY_SAVE_COMMAND_DATA_EXCEPTION = Gateway_SaveCommandData_Exception,
        GATEWAY_SAVE_COMMAND_DATA_START = Gateway_SaveCommandData_Start,
        GATEWAY_SAVE_FARM_USER_BEFORE_USER_INFO = Gateway_SaveFarmUser_BeforeSetResponse,
        GATEWAY_SAVE_FARM_USER_EXCEPTION = Gateway_SaveFarmUser_Exception,
        GATEWAY_SAVE_FARM_USER_START = Gateway_SaveFarmUser_Start,
        GATEWAY_SAVE_GATEWAY_INFO_BEFORE_USER_INFO = Gateway_SaveGatewayInfo_BeforeSetResponse,
        GATEWAY_SAVE_GATEWAY_INFO_EXCEPTION = Gateway_SaveGatewayInfo_Exception,
        GATEWAY_SAVE_GATEWAY_INFO_START = Gateway_SaveGatewayInfo_Start,
        GATEWAY_SCAN_STATUS_BEFORE_USER_INFO = Gateway_GetHouseScanStatus_BeforeSetResponse,
        GATEWAY_SCAN_STATUS_EXCEPTION = Gateway_GetHouseScanStatus_Exception,
        GATEWAY_SCAN_STATUS_START = Gateway_GetHouseScanStatus_Start,
        /// <summary>
        /// GatewayStateChangedAfterHubStart (2102), GatewayStateChangedBeforeHubResponse (2010) and
        /// GatewayStateChangedBeforeHubStart (2101) sit together by name but not by value.
        /// </summary>
        GatewayStateChangedAfterHubStart = Gateway_SignalR_Init_AfterInit,
        GatewayStateChangedBeforeHubResponse = Gateway_hubConnection_StateChanged_BeforeSetResponse,
        GatewayStateChangedBeforeHubStart = Gateway_SignalR_Init_BeforeInit,
        /// <summary>
        /// General resolves to General_Information, so it carries 0 and has no attribute of its
        /// own; reading its field's attribute finds none.
        /// </summary>
        General = General_Information,
        GetSpecificRequestEventLogs__BeforeCallGateway = Web_GetSpecificRequestEventLogs_BeforeCallGatewayMethod,
        GetSpecificRequestEventLogs__CompleteProcess = Web_GetSpecificRequestEventLogs_CompleteProcess,
        HandleError = Gateway_SignalR_Init_Exception,
        HouseDashboardEventEcho = Web_SetOnHouseDashboardDataChangedReponse_BeforeSendToClient_ComboxDate,
        /// <summary>
        /// Info_Gateway_Comm and Info_Gateway_Comm_Response (20134 and 20135) form the new group
        /// "CommunicatorData" with EventTypeID 9. Only the response code sets IsEndProcessAction,
        /// and only the first sets IsAdvanced.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "CommunicatorData", FriendlyName = "Web Communicator Data Before Call Gateway Method", IsAdvanced = true)]
        Info_Gateway_Comm = 20134,
        [LogActionMetadata(EventTypeID = 9, GroupName = "CommunicatorData", FriendlyName = "Web Communicator Data Complete Process", IsEndProcessAction = true)]
        Info_Gateway_Comm_Response = 20135,
        /// <summary>
        /// InitGateway resolves to 809, and the LorviNor names that follow resolve to 6001 and
        /// 6000.
        /// </summary>
        InitGateway = Web_SignalR_GetGatewayInfoObj_Exception,
        LorviNorInvalidUdpFile = LorviNor_InvalidUdpFile,
        LorviNorInvalidUdpFileVersion = LorviNor_InvalidUdpFileVersionString,
        MinMaxValueWeb_BeforeCallGatewayMethod = Web_RNBL_GetMinMaxValue_BeforeCallGatewayMethod,
        MinMaxValueWeb_CompleteProcess = Web_RNBL_GetMinMaxValue_CompleteProcess,
        NONE = None,
        Process = Web_Collect_GetCollectData_Start,
        ProcessComplete = Web_Collect_GetCollectData_End,
        RNBLEventOnAlarmChanged = Gateway_RNBL_Event_OnAlarmChanged,
        RNBLEventOnMenuChange = Gateway_RNBL_Event_OnMenuChange,
        RNBLEventOnScanProgress = Gateway_RNBL_Event_OnScanProgress,
        RNBLEventOnSiteControllersReadyEmptyFarm = Gateway_RNBL_Event_OnSiteControllersReady_EmptyFarm,
        RNBLEventOnSiteControllersReadyEnd = Gateway_RNBL_Event_OnSiteControllersReady_End,
        RNBLEventOnSiteControllersReadyHousesFound = Gateway_RNBL_Event_OnSiteControllersReady_HousesFound,
        RNBLEventOnSiteControllersReadyStart = Gateway_RNBL_Event_OnSiteControllersReady_Start,
        RNBLEventOnSiteMappingChange = Gateway_RNBL_Event_OnSiteMappingChange,
        RNBLEventOnSystemNotification = Gateway_RNBL_Event_OnSystemNotification,
        RNBLEventOnSystemStateChanged = Gateway_RNBL_Event_OnSystemStateChanged,
        RNBLEventOnTempReminderMsgShow = Gateway_RNBL_Event_OnTempReminderMsgShow,
        /// <summary>
        /// RNBLEventOnWarningMsgShow (20155) uses GroupName "OnWarningMsgShow".
        /// SetWarningMsgReponse, its _End form and gateway_OnWarningMsgShow use "OnWarningMsg", so
        /// these warning codes fall into two groups.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnWarningMsgShow", FriendlyName = "Gateway RNBL Event On Warning Msg Show", IsEndProcessAction = true, IsAdvanced = true)]
        RNBLEventOnWarningMsgShow = 20155,
        RNBLEventSendToAllStatus = Gateway_RNBL_Event_OnSendToAllStatus,
        RNBL_API_Gateway_OnScanProgress = Gateway_clsRNBLAPI_Gateway_OnScanProgress,
        RNBL_API_Gateway_OnUnitsChanged = Gateway_clsRNBLAPI_Gateway_OnUnitsChanged_BeforeSetResponse,
        /// <summary>
        /// RegisterWebSocket and RegisterWebSocketException are 801 and 802, the first two hub
        /// codes.
        /// </summary>
        RegisterWebSocket = Web_SignalR_Gateway_OnConnected,
        RegisterWebSocketException = Web_SignalR_Gateway_OnConnected_Exception,
        RnblServiceAfterCancelSendToAll = RNBL_ServiceAfterCancelSendToAll,
        RnblServiceAfterCheckValidition = RNBL_ServiceAfterCheckValidition,
        RnblServiceAfterGetCommandData = RNBL_ServiceAfterGetCommandData,
        RnblServiceAfterGetMinMaxValue = RNBL_ServiceAfterGetMinMaxValue,
        RnblServiceAfterGetSiteControllersInfo = RNBL_ServiceAfterGetSiteControllersInfo,
        RnblServiceAfterSaveCommandData = RNBL_ServiceAfterSaveCommandData,
        RnblServiceBeforeCancelSendToAll = RNBL_ServiceBeforeCancelSendToAll,
        RnblServiceBeforeCheckValidition = RNBL_ServiceBeforeCheckValidition,
        RnblServiceBeforeGetCommandData = RNBL_ServiceBeforeGetCommandData,
        RnblServiceBeforeGetMinMaxValue = RNBL_ServiceBeforeGetMinMaxValue,
        RnblServiceBeforeGetSiteControllersInfo = RNBL_ServiceBeforeGetSiteControllersInfo,
        RnblServiceBeforeSaveCommandData = RNBL_ServiceBeforeSaveCommandData,
        SERVER_GATEWAY_TIME_GAP_END_RESPONSE = Gateway_UpdateServerGatewayTimeGap_End,
        SERVER_GATEWAY_TIME_GAP_START_RESPONSE = Gateway_UpdateServerGatewayTimeGap_Start,
        /// <summary>
        /// ScheduledTaskError resolves to 2411, not to 1390 or 2410, which share its GroupName.
        /// </summary>
        ScheduledTaskError = ScheduledTasksManager_OnException,
        ServerGatewayTimeGap = Gateway_UpdateServerGatewayTimeGap,
        SetAddUserConnectionReponse = Web_SetAddUserConnectionReponse_Start,
        SetAddUserConnectionReponse_End = Web_SetAddUserConnectionReponse_End,
        SetAlarmReponse = Web_SetAlarmReponse_Start,
        SetAlarmReponse_End = Web_SetAlarmReponse_End,
        SetCancelSendToAllReponse = Web_SetCancelSendToAllReponse_Start,
        SetCancelSendToAllReponse_End = Web_SetCancelSendToAllReponse_End,
        SetCheckValiditionReponse = Web_SetCheckValiditionReponse_Start,
        SetCheckValiditionReponse_End = Web_SetCheckValiditionReponse_End,
        SetCollectLogsResponse = Web_SetCollectLogsResponse_Start,
        SetCollectLogsResponse_End = Web_SetCollectLogsResponse_End,
        SetConfirmTempReminderReponse = Web_SetConfirmTempReminderReponse_Start,
        SetConfirmTempReminderReponse_End = Web_SetConfirmTempReminderReponse_End,
        /// <summary>
        /// SetConfirmWarningReponse and its _End form (20189 and 20190) join the "ConfirmWarning"
        /// group of 20056 to 20058 and set IsAdvanced.
        /// </summary>
        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmWarning", FriendlyName = "Web Set Confirm Warning Reponse Start", IsAdvanced = true)]
        SetConfirmWarningReponse = 20189,
        [LogActionMetadata(EventTypeID = 9, GroupName = "ConfirmWarning", FriendlyName = "Web Set Confirm Warning Reponse End", IsAdvanced = true)]
        SetConfirmWarningReponse_End = 20190,
        SetControllerDTReponse = Web_SetControllerDTReponse_Start,
        SetControllerDTReponse_End = Web_SetControllerDTReponse_End,
        SetControllerStatusChangedReponse = Web_SetControllerStatusChangedReponse_Start,
        SetControllerStatusChangedReponse_End = Web_SetControllerStatusChangedReponse_End,
        SetDeleteFarmUserReponse = Web_SetDeleteFarmUserReponse_Start,
        SetDeleteFarmUserReponse_End = Web_SetDeleteFarmUserReponse_End,
        SetGetCommandDataReponse = Web_SetGetCommandDataReponse_Start,
        SetGetCommandDataReponse_End = Web_SetGetCommandDataReponse_End,
        SetGetFarmInfoReponse = Web_SetGetFarmInfoReponse_Start,
        SetGetFarmInfoReponse_End = Web_SetGetFarmInfoReponse_End,
        SetGetFarmUsersReponse = Web_SetGetFarmUsersReponse_Start,
        SetGetFarmUsersReponse_End = Web_SetGetFarmUsersReponse_End,
        SetGetHouseDataReponse = Web_SetGetHouseDataReponse_Start,
        SetGetHouseDataReponse_End = Web_SetGetHouseDataReponse_End,
        SetGetHouseScanStatusReponse = Web_SetGetHouseScanStatusReponse_Start,
        SetGetHouseScanStatusReponse_End = Web_SetGetHouseScanStatusReponse_End,
        SetGetMinMaxValueReponse = Web_SetGetMinMaxValueReponse_Start,
        SetGetMinMaxValueReponse_End = Web_SetGetMinMaxValueReponse_End,
        SetGetSiteControllersInfoReponse = Web_SetGetSiteControllersInfoReponse_Start,
        SetGetSiteControllersInfoReponse_End = Web_SetGetSiteControllersInfoReponse_End,
        SetGetSpecificRequestEventLogsReponse = Web_SetGetSpecificRequestEventLogsReponse_Start,
        SetGetSpecificRequestEventLogsReponse_End = Web_SetGetSpecificRequestEventLogsReponse_End,
        SetInitializeVelvonoNetReponse = Web_SetInitializeVelvonoNetReponse_Start,
        SetInitializeVelvonoNetReponse_End = Web_SetInitializeVelvonoNetReponse_End,
        SetLoginReponse = Web_SetLoginReponse_Start,
        SetLoginReponse_End = Web_SetLoginReponse_End,
        SetLogoutReponse = Web_SetLogoutReponse_Start,
        SetLogoutReponse_End = Web_SetLogoutReponse_End,
        SetMenuReponse = Web_SetMenuReponse_Start,
        SetMenuReponse_End = Web_SetMenuReponse_End,
        SetOnGatewayConnectedReponse = Web_SetOnGatewayConnectedReponse_Start,
        SetOnGatewayConnectedReponse_End = Web_SetOnGatewayConnectedReponse_End,
        SetOnHouseDashboardDataChangedReponse = Web_SetOnHouseDashboardDataChangedReponse_Start,
        SetOnHouseDashboardDataChangedReponse_End = Web_SetOnHouseDashboardDataChangedReponse_End,
        /// <summary>
        /// The _InWebSide names resolve to the five-digit codes 13225 and 13221, not to 13223 and
        /// 1321 like the plain house and unified dashboard names.
        /// </summary>
        SetOnHouseDashboardDataChangedReponse_InWebSide = Web_SetOnHouseDashboardDataChangedReponse_End_ComboxDate,
        SetOnMenuChangeReponse = Web_SetOnMenuChangeReponse_Start,
        SetOnMenuChangeReponse_End = Web_SetOnMenuChangeReponse_End,
        SetOnUnifiedDashboardDataChangedReponse = Web_SetOnUnifiedDashboardDataChangedReponse_Start,
        SetOnUnifiedDashboardDataChangedReponse_End = Web_SetOnUnifiedDashboardDataChangedReponse_End,
        SetOnUnifiedDashboardDataChangedReponse_InWebSide = Web_SetOnUnifiedDashboardDataChangedReponse_End_ComboxDate,
        SetOnUnitsChangedReponse = Web_SetOnUnitsChangedReponse_Start,
        SetOnUnitsChangedReponse_End = Web_SetOnUnitsChangedReponse_End,
        SetRemoveUserConnectionReponse = Web_SetRemoveUserConnectionReponse_Start,
        SetRemoveUserConnectionReponse_End = Web_SetRemoveUserConnectionReponse_End,
        SetResetCommboxReponse = Web_SetResetCommboxReponse_Start,
        SetResetCommboxReponse_End = Web_SetResetCommboxReponse_End,
        SetRestartComputerReponse = Web_SetRestartComputerReponse_Start,
        SetRestartComputerReponse_End = Web_SetRestartComputerReponse_End,
        SetSaveCommandDataReponse = Web_SetSaveCommandDataReponse_Start,
        SetSaveCommandDataReponse_End = Web_SetSaveCommandDataReponse_End,
        SetSaveFarmUserReponse = Web_SetSaveFarmUserReponse_Start,
        SetSaveFarmUserReponse_End = Web_SetSaveFarmUserReponse_End,
        SetSaveGatewayInfoReponse = Web_SetSaveGatewayInfoReponse_Start,
        SetSaveGatewayInfoReponse_End = Web_SetSaveGatewayInfoReponse_End,
        SetSendToAllStatusReponse = Web_SetSendToAllStatusReponse_Start,
        SetSendToAllStatusReponse_End = Web_SetSendToAllStatusReponse_End,
        SetSystemNotificationReponse = Web_SetSystemNotificationReponse_Start,
        SetSystemNotificationReponse_End = Web_SetSystemNotificationReponse_End,
        SetSystemStateReponse = Web_SetSystemStateReponse_Start,
        SetSystemStateReponse_End = Web_SetSystemStateReponse_End,
        SetTempReminderMsgReponse = Web_SetTempReminderMsgReponse_Start,
        SetTempReminderMsgReponse_End = Web_SetTempReminderMsgReponse_End,
        /// <summary>
        /// SetWarningMsgReponse and its _End form are 20253 and 20254, with EventTypeID 10 and
        /// IsAdvanced set.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnWarningMsg", FriendlyName = "Web Set Warning Msg Reponse Start", IsAdvanced = true)]
        SetWarningMsgReponse = 20253,
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnWarningMsg", FriendlyName = "Web Set Warning Msg Reponse End", IsAdvanced = true)]
        SetWarningMsgReponse_End = 20254,
        SignalR_TraceListenerClient = Gateway_SignalR_TraceMessageClient,
        SignalrConClosed = Gateway_SignalR_Disconnected,
        SignalrConConnected = Gateway_SignalR_StateChanged_Connected,
        SignalrConError = Gateway_SignalR_Connection_Error_Exception,
        SignalrConErrorOnInitReconnect = Gateway_SignalR_Reconnect_Exception,
        SignalrConFinishedInitReconnect = Gateway_SignalR_Reconnect_AfterInit,
        SignalrConSlow = Gateway_SignalR_Connection_Slow,
        SignalrConStartedReconnect = Gateway_SignalR_Reconnect_BeforeInit,
        SignalrConStateChanged = Gateway_SignalR_StateChanged,
        SignalrConStateChangedError = Gateway_SignalR_StateChanged_Exception,
        SignalrConWaitingToReconnect = Gateway_SignalR_Reconnect_BeforeWait,
        UnRegisterGateway = Web_SignalR_Gateway_OnDisconnected_Exception,
        /// <summary>
        /// Unknown carries 9019, so it is an ordinary code rather than a fallback. Comparing a
        /// value with Unknown matches Gateway_Collect_OnDataCollectStateChanged_BeforeSetResponse,
        /// and a cast of an unnamed number does not become Unknown.
        /// </summary>
        Unknown = Gateway_Collect_OnDataCollectStateChanged_BeforeSetResponse,
        WEB_IN_GatewayConnection_Disconnected = Web_SignalR_Gateway_OnDisconnected,
        WEB_IN_GatewayConnection_Disconnected_Finalized = Web_SignalR_Gateway_OnDisconnected_AfterHandled,
        WEB_IN_GatewayConnection_SetResponse_End = Web_SetResponse_End,
        WEB_OUT_GatewayConnection_SaveGatewayInfo_BeforeCallingMethod = Web_SaveGatewayInfo_BeforeCallGatewayMethod,
        WEB_OUT_GatewayConnection_SaveGatewayInfo_Success = Web_SaveGatewayInfo_CompleteProcess,
        WEB_WaitForGatewayReponse_End = Web_WaitForGatewayReponse_End,
        WEB_WaitForGatewayReponse_Failed = Web_WaitForGatewayReponse_Failed,
        WEB_WaitForGatewayReponse_Timeout = Web_WaitForGatewayReponse_Timeout,
        /// <summary>
        /// WatchDogAction (20276) joins GroupName "GatewayHubConnection" with 2100 to 2124 and,
        /// like them, uses EventTypeID 0 and sets both flags.
        /// </summary>
        [LogActionMetadata(EventTypeID = 0, GroupName = "GatewayHubConnection", FriendlyName = "Gateway SignalR Connection Watchdog Reset", IsAdvanced = true, IsEndProcessAction = true)]
        WatchDogAction = 20276,
        /// <summary>
        /// The WebSignalREvent_* names map one to one onto 901 to 911 and 920. Sorted by name, they
        /// no longer follow the numeric order of those codes.
        /// </summary>
        WebSignalREvent_OnAfterConnect = Web_LogSignalR_ServerEvent_OnAfterConnect,
        WebSignalREvent_OnAfterDisconnect = Web_LogSignalR_ServerEvent_OnAfterDisconnect,
        WebSignalREvent_OnAfterIncoming = Web_LogSignalR_ServerEvent_OnAfterIncoming,
        WebSignalREvent_OnAfterOutgoing = Web_LogSignalR_ServerEvent_OnAfterOutgoing,
        WebSignalREvent_OnAfterReconnect = Web_LogSignalR_ServerEvent_OnAfterReconnect,
        WebSignalREvent_OnBeforeAuthorizeConnect = Web_LogSignalR_ServerEvent_OnBeforeAuthorizeConnect,
        WebSignalREvent_OnBeforeConnect = Web_LogSignalR_ServerEvent_OnBeforeConnect,
        WebSignalREvent_OnBeforeDisconnect = Web_LogSignalR_ServerEvent_OnBeforeDisconnect,
        WebSignalREvent_OnBeforeIncoming = Web_LogSignalR_ServerEvent_OnBeforeIncoming,
        WebSignalREvent_OnBeforeOutgoing = Web_LogSignalR_ServerEvent_OnBeforeOutgoing,
        WebSignalREvent_OnBeforeReconnect = Web_LogSignalR_ServerEvent_OnBeforeReconnect,
        WebSignalREvent_OnIncomingError = Web_LogSignalR_ServerEvent_Exception_OnIncomingError,
        Web_CommandData_BeforeCalltoGatewayMethod = Web_RNBL_SaveCommandData_BeforeCallGatewayMethod,
        Web_CommandData_CompleteProcess = Web_RNBL_SaveCommandData_CompleteProcess,
        Web_GetHouseScanStatus_StartProcess_CallGateway_AfterCallMethod = Web_GetHouseScanStatus_CompleteProcess,
        Web_GetHouseScanStatus_StartProcess_CallGateway_BeforeCallMethod = Web_GetHouseScanStatus_BeforeCallGatewayMethod,
        Web_GetMenu_BeforeCalltoGatewayMethod = Web_RNBL_GetMenu_BeforeCallGatewayMethod,
        Web_GetMenu_CompleteProcess = Web_RNBL_GetMenu_CompleteProcess,
        Web_InitializeVelvonoNet_StartProcess_CallGateway_AfterCallMethod = Web_InitializeVelvonoNet_CompleteProcess,
        Web_InitializeVelvonoNet_StartProcess_CallGateway_BeforeCallMethod = Web_InitializeVelvonoNet_BeforeCallGatewayMethod,
        Web_ServiceCall_Complete_SaveFarmUser = Web_SaveFarmUser_CompleteProcess,
        Web_ServiceCall_Start_SaveFarmUser = Web_SaveFarmUser_BeforeCallGatewayMethod,
        Web_Service_DeleteFarmUser_BeforeCallGatewayMethod = Web_DeleteFarmUser_BeforeCallGatewayMethod,
        Web_Service_DeleteFarmUser_CompleteProcess = Web_DeleteFarmUser_CompleteProcess,
        /// <summary>
        /// The lowercase-initial names come last in character-code order.
        /// clsMngIns_WebServerRequests_Gateway_CreateNewGatewayRequestObj resolves to 2002, and the
        /// ResponseObj form resolves to 2001.
        /// </summary>
        clsMngIns_WebServerRequests_Gateway_CreateNewGatewayRequestObj = Gateway_CreateNewGatewayRequestObj,
        clsMngIns_WebServerRequests_Gateway_CreateNewGatewayResponseObj = Gateway_CreateNewGatewayResponseObj,
        clsMngIns_WebServerRequests_Gateway_OnHouseDashboardDataChanged = Gateway_clsMngIns_WebServerRequests_Gateway_OnHouseDashboardDataChanged_BeforeSetResponse,
        clsMngIns_WebServerRequests_Gateway_clsRNBLAPI_Gateway_OnHouseControllersInfoResponse = Gateway_OnHouseDashboardDataChanged_BeforeSetResponse_ComboxDate,
        gatewayMngIns_WebServerRequests_Gateway_OnControllerDTChanged = Gateway_clsRNBLAPI_Gateway_OnControllerDTChanged_BeforeSetResponse,
        gatewayMngIns_WebServerRequests_Gateway_OnMenuChange = Gateway_clsRNBLAPI_Gateway_OnMenuChange_BeforeSetResponse,
        gatewayMngIns_WebServerRequests_Gateway_OnSystemNotification = Gateway_clsRNBLAPI_Gateway_OnSystemNotification_BeforeSetResponse,
        gateway_MngIns_WebServerRequests_Gateway_OnAlarmChanged = Gateway_clsRNBLAPI_Gateway_OnAlarmChanged_BeforeSetResponse,
        gateway_MngIns_WebServerRequests_Gateway_OnsystemStateChanged = Gateway_clsRNBLAPI_Gateway_OnSystemStateChanged_BeforeSetResponse,
        gateway_OnSendToAllShow = Gateway_clsRNBLAPI_Gateway_OnSendToAllStatus_BeforeSetResponse,
        gateway_OnUnifiedDashboardDataChanged = Gateway_clsMngIns_WebServerRequests_Gateway_OnUnifiedDashboardDataChanged_BeforeSetResponse,
        /// <summary>
        /// gateway_OnUnifiedDashboardDataChanged2 is 2351, the ComboxDate code, not a second name
        /// for 2350.
        /// </summary>
        gateway_OnUnifiedDashboardDataChanged2 = Gateway_OnUnifiedDashboardDataChanged_BeforeSetResponse_ComboxDate,
        /// <summary>
        /// gateway_OnWarningMsgShow (20313) is the only "OnWarningMsg" code that sets
        /// IsEndProcessAction.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "OnWarningMsg", FriendlyName = "Gateway On Warning Msg Show Request Before Set Response", IsAdvanced = true, IsEndProcessAction = true)]
        gateway_OnWarningMsgShow = 20313,
        /// <summary>
        /// gateway_SendUnitDataToWeb, at 20314, is the highest value in the enum and the only
        /// member in GroupName "SendToWeb". At place 314 it fits the 20000-plus-place numbering,
        /// under which a new code added at the end of the block would take 20315.
        /// </summary>
        [LogActionMetadata(EventTypeID = 10, GroupName = "SendToWeb", FriendlyName = "Gateway Send To Web Before Set Response", IsAdvanced = true, IsEndProcessAction = true)]
        gateway_SendUnitDataToWeb = 20314,
        #endregion
    }
    #endregion
    #endregion
}
