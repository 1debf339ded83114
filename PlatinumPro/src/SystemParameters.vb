' Builds the system parameters table out of many smaller sub-tables. InitializeTable creates only
' the sub-tables that the memory version, controller type, level-control method and vent mode call
' for. It also builds the option lists that the combo cells use. UpdateDataGridPrecision then
' walks those sub-tables in a fixed order, passing shared row, combo, header and decimal counters
' to each one so their rows stack into one grid. TransmitData sends edits back by copying and
' transmitting each related table in turn. InitializeTable must run before the grid is built,
' because the grid code calls fields that stay Nothing until then.
Imports SolnoLio
Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Each sub-table field stays Nothing until InitializeTable creates it, and many are created
    ''' only under certain versions, types or modes, so any new use must check the same conditions
    ''' first.
    ''' </summary>
    Protected m_objSys_Temp_Curve As Sys_TemperatureCurve
    Protected m_objSys_RadiantHeaters As Sys_RadiantHeaters
    Protected m_objSys_VentilationLevels As Sys_VentilationLevels
    Protected m_objSys_StirFan As Sys_StirFan
    Protected m_objSys_StaticPressure As Sys_StaticPressure
    Protected m_objSys_CoolPad As Sys_CoolPad
    Protected m_objSys_Foggers As Sys_Foggers
    Protected m_objSys_Humidity As Sys_Humidity
    Protected m_objSys_Humidity_STD As Sys_Humidity_STD
    Protected m_objSys_SoftMinMaxLevel As Sys_SoftMinMaxLevel
    Protected m_objSys_STD_Curtain As Sys_STD_Curtain
    Protected m_objSys_WeightMinMaxLevel As Sys_ByWeightMinMaxLevel
    Protected m_objSys_VentAndCurtainLevels As Sys_VentAndCurtainLevels
    ''' <summary>
    ''' Takes the place of m_objSys_VentAndCurtainLevels from memory version 24 on; InitializeTable
    ''' creates only one of the two.
    ''' </summary>
    Protected m_objSys_VentAndCurtainLevelsTableVer7 As Sys_VentAndCurtainLevelsTableVer7
    Protected m_objSys_Light As Sys_Light
    Protected m_objFeedQuantityUpdate As FeedQuantityUpdate
    Protected m_objFeedQuantity As Sys_NewFeedInventory
    Protected m_objActiveSilo As ActiveSilo
    Protected m_objSys_EmergencySet As Sys_EmergencySet
    Protected m_objSys_Alarm_Setting As Sys_Alarm_Setting
    Protected m_objSys_MinimumVentTimer As Sys_MinimumVentTimer
    Protected m_objSys_CO2 As Sys_CO2
    Protected m_objSys_WaterAndFeed As Sys_WaterAndFeed
    ''' <summary>
    ''' Breeder controller types get one of these two fields, chosen by memory version; all other
    ''' types get m_objSys_WaterAndFeed instead.
    ''' </summary>
    Protected m_objSys_WaterAndFeed_Bre As Sys_WaterAndFeed_Breeder
    Protected m_objSys_WaterAndFeed_Bre_MemVer23 As Sys_WaterAndFeedMemVer23
    Protected m_objSys_VariabletHeaters As Sys_VariabletHeaters
    Protected m_objSys_NaturalProgram As Sys_NaturalProgram


    Protected m_objSys_FeedScaleProgram As Sys_FeedScaleProgram
    ''' <summary>
    ''' From memory version 23 on, this field holds a Sys_AmmoniaTreatment_Ver2 object created by
    ''' type name.
    ''' </summary>
    Protected m_objSys_AmmoniaTreatment As Sys_AmmoniaTreatment
    Protected m_objSys_AmmoniaTreatmentStandard As Sys_AmmoniaTreatmentStandard
    Protected m_objSys_CO2TreatmentStandard As Sys_CO2TreatmentStandard

    Protected m_objListSysTables As New Collection
    ''' <summary>
    ''' Entry 0 is a "both" or "all" choice; one entry per feed bin follows it.
    ''' </summary>
    Protected m_strListActiveFeeder As New List(Of String)
    ''' <summary>
    ''' Reset to False each time TransmitData starts.
    ''' </summary>
    Protected m_boolUpdateSilo As Boolean = False
    ''' <summary>
    ''' The tunnel, attic stop fan and light lists each start with "NONE", followed by numbered
    ''' device display names.
    ''' </summary>
    Protected m_strListTunnel As New List(Of String)
    Protected m_strListAttic_Stop_Fan As New List(Of String)
    Protected m_strListQuantity As New List(Of String)
    Protected m_strListLight As New List(Of String)
    Protected m_strListLightString As New List(Of String)
    Protected m_objSys_STDFoggers As Sys_STDFoggers
    Protected m_objSys_STDVar_Speed As Sys_STDVar_Speed
    Protected m_objSys_HardwareChecklist As Sys_HardwareChecklist
    Protected m_objSysFloorHeater As Sys_FloorHeater
    Protected m_objSysWaterOnDemand As Sys_WaterOnDemand
    Protected m_objSysCurtainCalibration As Sys_CurtainCalibration
    Protected m_objSysCycleHeater As Sys_CycleHeaters
    Protected m_objSysTHI As Sys_THI

    Public IsWeb As Boolean
    ''' <summary>
    ''' Assigned only when the memory version is 27 or above; otherwise it keeps its False default.
    ''' </summary>
    Public SensorLuxExist As Boolean


#Region "Ctor"
    Public Sub New()
        ' The base class uses this fixed command ID and table name to identify the table; column
        ' headers are hidden.
        Me.m_intTableCommandID = 57
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True

        m_strTableName = "SystemParameters"
        IsWeb = False
    End Sub

#End Region

#Region "DataTransfer"

    ''' <summary>
    ''' Only writes a performance-log entry carrying the total table data size, then reports
    ''' success; no data is read here.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean

        Utilities.WriteToPerformanceLog(Nothing, m_intTotalTableDataSize, Nothing, Nothing, "00:00:00", "00:00:00", Nothing, m_intTableCommandID, 0)

        Return True
    End Function

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' Base initialization runs first, and the version, type and setup fields below are tested
        ' only after it.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        ' Versions 0 to 5 add nothing here. Versions 6 and 8 to 10 add the natural program and
        ' feed inventory, while 7 adds only the feed inventory. Any other value adds
        ' water-on-demand, cycle heaters, curtain calibration, and a floor heater for CONCEPT or
        ' RES types.
        Select Case Me.m_intMemoryVersion
            Case 0, 1, 2, 3, 4, 5
            Case 6
                m_objSys_NaturalProgram = Me.CreateObjectReference(GetType(Sys_NaturalProgram).Name, True, True)
                m_objFeedQuantity = Me.CreateObjectReference(GetType(Sys_NewFeedInventory).Name, True, False)
            Case 7
                m_objFeedQuantity = Me.CreateObjectReference(GetType(Sys_NewFeedInventory).Name, True, False)
            Case 8, 9, 10
                m_objSys_NaturalProgram = Me.CreateObjectReference(GetType(Sys_NaturalProgram).Name, True, True)
                m_objFeedQuantity = Me.CreateObjectReference(GetType(Sys_NewFeedInventory).Name, True, False)
            Case Else
                m_objFeedQuantity = Me.CreateObjectReference(GetType(Sys_NewFeedInventory).Name, True, False)
                m_objSys_NaturalProgram = Me.CreateObjectReference(GetType(Sys_NaturalProgram).Name, True, True)
                If m_enumPlatinumType = DalnoMex.MCL_TYPE.MCL_CONCEPT Or m_enumPlatinumType = DalnoMex.MCL_TYPE.MCL_RES Then
                    m_objSysFloorHeater = Me.CreateObjectReference(GetType(Sys_FloorHeater).Name, True, False)
                End If
                m_objSysWaterOnDemand = Me.CreateObjectReference(GetType(Sys_WaterOnDemand).Name, True, False)
                m_objSysCycleHeater = Me.CreateObjectReference(GetType(Sys_CycleHeaters).Name, True, False)
                m_objSysCurtainCalibration = Me.CreateObjectReference(GetType(Sys_CurtainCalibration).Name, True, False)
        End Select
        ' These sub-tables are created for every memory version and type.
        m_objSys_Temp_Curve = Me.CreateObjectReference(GetType(Sys_TemperatureCurve).Name, True, True)
        m_objSys_RadiantHeaters = Me.CreateObjectReference(GetType(Sys_RadiantHeaters).Name, True, True)
        m_objSys_VariabletHeaters = Me.CreateObjectReference(GetType(Sys_VariabletHeaters).Name, True, False)
        ' For example, version 24 gets the Ver7 vent-and-curtain table and version 23 gets the
        ' older one; the curtain branch in UpdateDataGridPrecision splits at the same point.
        If m_intMemoryVersion >= 24 Then
            m_objSys_VentAndCurtainLevelsTableVer7 = Me.CreateObjectReference(GetType(Sys_VentAndCurtainLevelsTableVer7).Name, True, False)
        Else
            m_objSys_VentAndCurtainLevels = Me.CreateObjectReference(GetType(Sys_VentAndCurtainLevels).Name, True, False)
        End If
        m_objSys_Light = Me.CreateObjectReference(GetType(Sys_Light).Name, True, True)
        m_objFeedQuantityUpdate = Me.CreateObjectReference(GetType(FeedQuantityUpdate).Name, True, True)
        m_objActiveSilo = Me.CreateObjectReference(GetType(ActiveSilo).Name, True, True)


        m_objSys_EmergencySet = Me.CreateObjectReference(GetType(Sys_EmergencySet).Name, True, True)
        m_objSys_Alarm_Setting = Me.CreateObjectReference(GetType(Sys_Alarm_Setting).Name, True, True)
        m_objSys_MinimumVentTimer = Me.CreateObjectReference(GetType(Sys_MinimumVentTimer).Name, True, True)

        m_objSys_CO2 = Me.CreateObjectReference(GetType(Sys_CO2).Name, True, False)

        ' The four breeder types choose their water-and-feed table by version: 23 and up gets the
        ' MemVer23 table, and below that gets the breeder table.
        If m_enumPlatinumType = MCL_TYPE.MCL_BREEDERS Or m_enumPlatinumType = MCL_TYPE.MCL_BREEDERS_200 Or m_enumPlatinumType = MCL_TYPE.MCL_CF_BRE Or m_enumPlatinumType = MCL_TYPE.MCL_CF_BRE_200 Then
            If m_intMemoryVersion >= 23 Then
                m_objSys_WaterAndFeed_Bre_MemVer23 = Me.CreateObjectReference(GetType(Sys_WaterAndFeedMemVer23).Name, True, True)
            Else
                m_objSys_WaterAndFeed_Bre = Me.CreateObjectReference(GetType(Sys_WaterAndFeed_Breeder).Name, True, True)
            End If
        Else
            m_objSys_WaterAndFeed = Me.CreateObjectReference(GetType(Sys_WaterAndFeed).Name, True, True)
        End If
        m_objSys_VentilationLevels = Me.CreateObjectReference(GetType(Sys_VentilationLevels).Name, True, True)
        m_objSys_StirFan = Me.CreateObjectReference(GetType(Sys_StirFan).Name, True, True)
        m_objSys_StaticPressure = Me.CreateObjectReference(GetType(Sys_StaticPressure).Name, True, True)
        m_objSys_CoolPad = Me.CreateObjectReference(GetType(Sys_CoolPad).Name, True, True)

        ' At most one min/max level table exists: by-weight or soft-min. Any other level-control
        ' mode creates neither.
        If m_objProgramSetup.LevelControl = DalnoMex.LevelControl.CM_ByWeight Then
            m_objSys_WeightMinMaxLevel = Me.CreateObjectReference(GetType(Sys_ByWeightMinMaxLevel).Name, True, True)
        ElseIf m_objProgramSetup.LevelControl = DalnoMex.LevelControl.CM_SoftMin Then
            m_objSys_SoftMinMaxLevel = Me.CreateObjectReference(GetType(Sys_SoftMinMaxLevel).Name, True, True)

        End If


        ' Precision mode gets humidity and foggers. Every other mode gets the standard foggers,
        ' variable speed, humidity and curtain tables.
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.Precision Then
            m_objSys_Humidity = Me.CreateObjectReference(GetType(Sys_Humidity).Name, True, False)
            m_objSys_Foggers = Me.CreateObjectReference(GetType(Sys_Foggers).Name, True, True)
        Else
            m_objSys_STDFoggers = Me.CreateObjectReference(GetType(Sys_STDFoggers).Name, True, True)
            m_objSys_STDVar_Speed = Me.CreateObjectReference(GetType(Sys_STDVar_Speed).Name, True, True)
            m_objSys_Humidity_STD = Me.CreateObjectReference(GetType(Sys_Humidity_STD).Name, True, False)
            m_objSys_STD_Curtain = Me.CreateObjectReference(GetType(Sys_STD_Curtain).Name, True, False)

        End If

        ' For example, precision at version 22 gets Sys_AmmoniaTreatment, at 23 it gets the Ver2
        ' type in the same field, and at 17 it gets none. THI exists only from version 29.
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.Precision Then
            If m_intMemoryVersion >= 23 Then
                m_objSys_AmmoniaTreatment = Me.CreateObjectReference(GetType(Sys_AmmoniaTreatment_Ver2).Name, True, True)
            ElseIf m_intMemoryVersion >= 18 Then
                m_objSys_AmmoniaTreatment = Me.CreateObjectReference(GetType(Sys_AmmoniaTreatment).Name, True, True)
            End If
            If m_intMemoryVersion >= 29 Then
                m_objSysTHI = Me.CreateObjectReference(GetType(Sys_THI).Name, True, True)
            End If
        End If

        ' Standard mode gets its ammonia and CO2 treatment tables only from version 19.
        If m_intMemoryVersion >= 19 Then
            If m_objProgramSetup.VentMode = DalnoMex.VentMode.Standard Then
                m_objSys_AmmoniaTreatmentStandard = Me.CreateObjectReference(GetType(Sys_AmmoniaTreatmentStandard).Name, True, True)
                m_objSys_CO2TreatmentStandard = Me.CreateObjectReference(GetType(Sys_CO2TreatmentStandard).Name, True, True)
            End If
        End If



        ' Links both heater tables into the temperature curve as set-point tables; this must
        ' follow their creation above, or the curve would receive Nothing.
        If Not m_objSys_Temp_Curve Is Nothing Then
            m_objSys_Temp_Curve.RadiantHeatersSetPointTable = m_objSys_RadiantHeaters
        End If
        If Not m_objSys_Temp_Curve Is Nothing Then
            m_objSys_Temp_Curve.VariabletHeatersSetPointTable = m_objSys_VariabletHeaters
        End If
        ' Starts with "LangKey_Both", then feed bin 1 and feed bin 2.
        m_strListActiveFeeder.AddRange(New String() {"LangKey_Both", Me.SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String)(New String() {"$PP_FeedBin", "1"})), Me.SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String)(New String() {"$PP_FeedBin", "2"}))})
        m_strListTunnel.Add("NONE")
        m_strListAttic_Stop_Fan.Add("NONE")
        ' With a tunnel count of 3, both lists become "NONE", then the group display name followed
        ' by 1, 2 and 3.
        Dim tunnelCount As Integer = m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelFan", TypeOfIO.Output)
        For ind As Integer = 1 To tunnelCount
            m_strListTunnel.Add(m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", TypeOfIO.Output) & " " & ind)
            m_strListAttic_Stop_Fan.Add(m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", TypeOfIO.Output) & " " & ind)
        Next

        m_strListLight.Add("NONE")
        Dim lightscount As Integer = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Output)
        For ind As Integer = 1 To lightscount
            m_strListLight.Add(m_objDevicesGroupsManager.GroupNameForDisplay("Light", TypeOfIO.Output) & " " & ind)
        Next
        ' Yes/no options, in that order, so index 0 is NO.
        m_strListQuantity.Add("NO")
        m_strListQuantity.Add("YES")

        ' The feed quantity update table is told the silo count before the feeder list is
        ' finished.
        m_objFeedQuantityUpdate.SetNumberOfSilos = m_intNumberOfSilos
        ' With 4 silos, bins 3 and 4 are appended and entry 0 becomes "LangKey_ALL", giving 5
        ' entries. Any other count keeps the 3 entries with "LangKey_Both".
        If m_intNumberOfSilos = 4 Then
            m_strListActiveFeeder.AddRange(New String() {Me.SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String)(New String() {"$PP_FeedBin", "3"})), Me.SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String)(New String() {"$PP_FeedBin", "4"}))})
            m_strListActiveFeeder(0) = "LangKey_ALL"
        End If

        If m_intMemoryVersion >= 27 Then
            SensorLuxExist = m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("LightSensorLux", TypeOfIO.Input)
        End If
        ' The device ID lists are filled last, once the device groups have been used above.
        InitFansList()
        InitWODList()
    End Sub

    ''' <summary>
    ''' Device IDs for fan choices: the NONE ID first, then all tunnel fan IDs, then all exhaust fan
    ''' IDs. The list is cleared first so a repeat call does not add duplicates.
    ''' </summary>
    Private m_listFans As New List(Of Integer)
    Private Sub InitFansList()
        m_listFans.Clear()
        m_listFans.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID)
        Dim listAllTunnelFans As New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Output, True))
        For ind As Integer = 0 To listAllTunnelFans.Count - 1
            m_listFans.Add(listAllTunnelFans.Item(ind))
        Next
        Dim listAllExhaustFans As New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Output, True))
        For ind As Integer = 0 To listAllExhaustFans.Count - 1
            m_listFans.Add(listAllExhaustFans.Item(ind))
        Next
    End Sub

    Protected m_listWOD As New List(Of Integer)
    Private Sub InitWODList()
        ' Below memory version 11 the list is left as it is; from 11 on, it is rebuilt starting
        ' with the NONE ID.
        If m_intMemoryVersion >= 11 Then
            m_listWOD.Clear()
            Dim listAll As New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("WaterOnDemand", TypeOfIO.Output, True))
            m_listWOD.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID)
            ' Real device IDs are added only when at least one water-on-demand output is connected
            ' on a MAX733 card; otherwise NONE is the only choice.
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", TypeOfIO.Output, CARD_KIND.MAX733) Then
                For ind As Integer = 0 To listAll.Count - 1
                    m_listWOD.Add(listAll.Item(ind))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pushes every related table to the controller, one after another.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean

        m_boolUpdateSilo = False

        ' With no related tables there is nothing to send, so the error is logged and False
        ' returned.
        If _RelatedObjects Is Nothing Then
            Utilities.WriteErrorToFile("SystemParameters", "TransmitData", 0, 0, "_RelatedObjects Is nothing.", 0, False, "", Nothing, 0, Nothing)
            Return False
        End If

        For Each Table As SolnoLio.cTable In _RelatedObjects
            ' Each table has its own Try, so an exception in one table is logged and the remaining
            ' tables are still sent.
            Try
                ' Edits are copied from the window into the local array first, so the transmit
                ' carries what the user entered.
                Table.CopyData(DataDirection.WindowToLocalArray)

                ' FeedQuantityUpdate, matched by type name, gets its data copied but is never
                ' transmitted here.
                If Not Table.GetType.Name = "FeedQuantityUpdate" Then
                    If Not Table.TransmitData(Primery, offset) Then
                        Utilities.WriteErrorToFile("SystemParameters", "TransmitData", 0, 0, [String].Format("Table {0} could Not be saved. Error: TransmitData return false ", Table.TableName), 0, False, "", Nothing, 0, Nothing)
                    End If
                End If
            Catch ex As Exception
                Utilities.WriteErrorToFile("SystemParameters", "TransmitData", 0, 0, [String].Format("Table {0} could Not be saved. Error: {1}", Table.TableName, ex.Message), 0, False, "", Nothing, 0, Nothing)
            End Try
        Next
        ' Returns True even if some tables failed; those failures show only in the error file.
        Return True
    End Function

#End Region

#Region "View Related Methods"

    Public Overrides Sub SetRowsAndColsNum()
        ' The table has 5 columns, of which 2 are displayed.
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' Any vent mode other than Precision goes to the standard layout.
        If MyBase.VentMode = DalnoMex.VentMode.Precision Then ' Precision
            UpdateDataGridPrecision(dg_table)
        Else ' Standard
            UpdateDataGridVerStandard(dg_table)
        End If

        ' The help array is built after the rows, so it sees the finished grid.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' All four counters start at zero. Each sub-table in turn adds its rows using the same
    ''' counters, so the call order here is the on-screen row order. The conditions repeat those in
    ''' InitializeTable so that no uncreated field is called.
    ''' </summary>
    Protected Overridable Sub UpdateDataGridPrecision(ByRef dg_table As datagridTable)
        Dim RowNum As Integer = 0
        Dim ComboRowIndex As Integer = 0
        Dim HeaderRowIndex As Integer = 0
        Dim DecimalRowIndex As Integer = 0

        m_objSys_Temp_Curve.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)

        ' THI is created only in precision mode from version 29, which matches this check.
        If m_intMemoryVersion >= 29 Then
            m_objSysTHI.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        End If

        ' Cycle heaters exist only in the version 11-and-up branch of InitializeTable.
        If m_intMemoryVersion >= 11 Then
            m_objSysCycleHeater.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        End If

        m_objSys_RadiantHeaters.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)

        m_objSys_VariabletHeaters.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        ' Matches the floor heater's creation: version 11 or above and a CONCEPT or RES type.
        If m_intMemoryVersion >= 11 AndAlso (PlatinumType = MCL_TYPE.MCL_CONCEPT Or PlatinumType = MCL_TYPE.MCL_RES) Then
            m_objSysFloorHeater.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        End If
        m_objSys_Humidity.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        m_objSys_CO2.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        If m_intMemoryVersion >= 18 Then
            m_objSys_AmmoniaTreatment.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        End If
        m_objSys_StaticPressure.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        m_objSys_VentilationLevels.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        If m_objProgramSetup.LevelControl = DalnoMex.LevelControl.CM_ByWeight Then
            m_objSys_WeightMinMaxLevel.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        ElseIf m_objProgramSetup.LevelControl = DalnoMex.LevelControl.CM_SoftMin Then
            m_objSys_SoftMinMaxLevel.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        End If

        ' Curtain rows depend on version: 0 to 16 use the oldest layout, 17 to 23 the newer one,
        ' and 24 and up the Ver7 table created for those versions.
        Select Case m_intMemoryVersion
            Case 0 To 16
                UpdateCurtainSetInGrid(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex)
            Case 17 To 23
                UpdateCurtainNEWSetInGrid(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex)
            Case Else
                UpdateCurtainSetInGridVer7(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex)
        End Select
        m_objSys_CoolPad.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        m_objSys_Foggers.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        ' Light rows are skipped for version 6; the numbered light list supplies their combo
        ' options.
        If Not m_intMemoryVersion = 6 Then
            m_objSys_Light.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Me.m_strListLight)
        End If

        UpdateWaterAndFeedSetInGrid(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex)

        ' Emergency settings appear only for non-8000i types whose controller major version is
        ' below 6.
        If m_enumPlatinumType <> MCL_TYPE.MCL_8000i AndAlso m_objConfigurator.m_objHouseInfo.ControllerVersionMajor < 6 Then
            m_objSys_EmergencySet.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        End If

        ' The natural program exists for version 6 and for 8 and up, and is still hidden on 8000i.
        If m_intMemoryVersion = 6 Or (m_intMemoryVersion >= 8) Then
            If Not PlatinumType = MCL_TYPE.MCL_8000i Then
                m_objSys_NaturalProgram.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
            End If
        End If

        ' Water-on-demand rows are hidden on 8000i, CONCEPT and RES types.
        If m_intMemoryVersion >= 11 Then
            If Not PlatinumType = MCL_TYPE.MCL_8000i And Not PlatinumType = MCL_TYPE.MCL_CONCEPT And Not PlatinumType = MCL_TYPE.MCL_RES Then
                m_objSysWaterOnDemand.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
            End If
        End If

        m_objSys_Alarm_Setting.InsertDataToTableRows(dg_table, RowNum, ComboRowIndex, HeaderRowIndex, DecimalRowIndex, Nothing)
        ' The final RowNum is used as the grid's total row count.
        m_intTableTotalRows = RowNum

    End Sub


#End Region
#Region "Commands"


#End Region

End Class
