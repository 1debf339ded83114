' Builds a controller's temperature-and-timer settings table from values owned by other settings
' tables: ventilation levels, temperature curve, stir fan, radiant heaters, attic vent levels and,
' from memory version 17, curtains. InitializeTable must run first, because it links those
' objects, picks the attic levels object by memory version and fills the fan list used for the
' attic stop-fan choice. ConvertDataFromStructureToDataTable moves values from the linked
' structures into grid rows, and UpdateStruct moves them back. Both work by fixed row positions
' that change with memory version. TransmitData then copies and sends each linked object's data in
' turn.
Imports DalnoMex
Imports SolnoLio
Imports System.Data
''' <summary>
''' this class represents Temp And Timer setting 
''' </summary>

Public Class Sys_TempAndTimerSetting
    Inherits Sys_RadiantHeaters
#Region "Private  variables"
    ''' <summary>
    ''' A separate radiant heaters object, linked in InitializeTable. The heater rows read and write
    ''' its structure, and this table takes its Configurator, rather than using the state this class
    ''' inherits.
    ''' </summary>
    Private m_objSysRadiantHeaters As Sys_RadiantHeaters
    Private m_objSysVentilationLevels As Sys_VentilationLevels
    Private m_objSysStirFan As Sys_StirFan

    Private m_objSysTemperatureCurve As Sys_TemperatureCurve
    ''' <summary>
    ''' Used only below memory version 24. From version 24 the Ver7 object below is created instead,
    ''' so InitializeTable creates only one of the two.
    ''' </summary>
    Private m_objSysVentAndCurtainLevels As Sys_VentAndCurtainLevels
    Private m_objSysVentAndCurtainLevelsVer7 As Sys_VentAndCurtainLevelsTableVer7
    ''' <summary>
    ''' Created only from memory version 17, so the curtain rows and the curtain transmit step exist
    ''' only at those versions.
    ''' </summary>
    Private m_objSysCurtains As Sys_STD_Curtain
    ''' <summary>
    ''' Attic stop-fan choices by list position: index 0 is the none device, then tunnel fan relays,
    ''' then exhaust fan relays. Grid cells store an index into this list, not a device ID.
    ''' </summary>
    Private m_listFans As List(Of Integer)
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Sets the command ID this table uses and hides column headers. The fan list is created here
    ''' so that InitializeTable can clear and refill it on each call.
    ''' </summary>
    Public Sub New()
        m_listFans = New List(Of Integer)
        m_intTableCommandID = 102
        Me._ShowColumnsHeader = False
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        '<call initialize of table preferences >
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Each linked table object comes from CreateObjectReference with the same flags. The row
        ' methods below read and write these objects' structures directly.
        m_objSysVentilationLevels = CreateObjectReference("Sys_VentilationLevels", True, True)
        m_objSysTemperatureCurve = CreateObjectReference("Sys_TemperatureCurve", True, True)
        m_objSysStirFan = CreateObjectReference("Sys_StirFan", True, True)
        m_objSysRadiantHeaters = CreateObjectReference("Sys_RadiantHeaters", True, True)

        ' Memory version 24 and later use the Ver7 attic levels table.
        ' ConvertDataFromStructureToDataTable, UpdateStruct and TransmitData branch on the same
        ' threshold, so all of them must stay in step with this choice.
        If MemoryVersion >= 24 Then
            m_objSysVentAndCurtainLevelsVer7 = CreateObjectReference("Sys_VentAndCurtainLevelsTableVer7", True, True)
        Else
            m_objSysVentAndCurtainLevels = CreateObjectReference("Sys_VentAndCurtainLevels", True, True)
        End If

        If MemoryVersion >= 17 Then
            m_objSysCurtains = CreateObjectReference("Sys_STD_Curtain", True, True)
        End If

        ' Borrows the heater table's configurator, so m_objSysRadiantHeaters must already be
        ' linked above.
        Me.Configurator = Me.m_objSysRadiantHeaters.Configurator

        ' Cleared first so that a repeated call does not append duplicates. Example: tunnel fans
        ' with IDs 5 and 6 and one exhaust fan with ID 9 give [none, 5, 6, 9], and a grid value of
        ' 3 then selects fan 9.
        m_listFans.Clear()
        m_listFans.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID)
        Dim tun_fans As New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Relay, True))
        For i As Integer = 0 To tun_fans.Count - 1
            m_listFans.Add(tun_fans(i))
        Next
        Dim exhaust_fans As New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Relay, True))
        For i As Integer = 0 To exhaust_fans.Count - 1
            m_listFans.Add(exhaust_fans(i))
        Next

    End Sub

    ''' <summary>
    ''' Stores the controller number and reports success without reading any bytes. The values shown
    ''' come from the linked objects' structures.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        m_intControllerID = Primery
        Return True
    End Function

    ''' <summary>
    ''' Behaves like the two-argument overload; bytes_to_read and offset are not used.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean
        m_intControllerID = Primery
        Return True
    End Function
    ''' <summary>
    ''' This function asks all members class to send data structures to host
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        'get data from other controls to this shared structure

        m_objSysVentilationLevels.CopyData(DataDirection.Transmit)
        m_objSysTemperatureCurve.CopyData(DataDirection.Transmit)
        m_objSysStirFan.CopyData(DataDirection.Transmit)
        m_objSysRadiantHeaters.CopyData(DataDirection.Transmit)

        If MemoryVersion >= 24 Then
            m_objSysVentAndCurtainLevelsVer7.CopyData(DataDirection.Transmit)
        Else
            m_objSysVentAndCurtainLevels.CopyData(DataDirection.Transmit)
        End If

        If MemoryVersion >= 17 Then
            m_objSysCurtains.CopyData(DataDirection.Transmit)
        End If

        ' Sending starts only after every linked object has copied its data for transmit. Objects
        ' are sent in a fixed order, and the first failure returns False at once, so earlier
        ' objects may already have been sent while later ones are not.
        If Not m_objSysVentilationLevels.TransmitData(Primery, offset) Then Return False

        ' The temperature curve uses a dedicated send for this settings table instead of its
        ' general TransmitData.
        If Not m_objSysTemperatureCurve.TransmitDataForTempTimerSettings(Primery, offset) Then Return False
        If Not m_objSysStirFan.TransmitData(Primery, offset) Then Return False
        If Not m_objSysRadiantHeaters.TransmitData(Primery, offset) Then Return False

        ' The attic levels object sent is the same one InitializeTable created for this memory
        ' version.
        If MemoryVersion >= 24 Then
            If Not m_objSysVentAndCurtainLevelsVer7.TransmitData(Primery, offset) Then Return False
        Else
            If Not m_objSysVentAndCurtainLevels.TransmitData(Primery, offset) Then Return False
        End If

        If MemoryVersion >= 17 Then
            If Not m_objSysCurtains.TransmitData(Primery, offset) Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Column 0 holds the field name and column 1 the value. There are 14 rows below version 17, 17
    ''' at version 17 (three curtain rows added) and 18 from version 18 (temperature choice added).
    ''' These counts match the row indices used by the convert and update methods.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2

        If MemoryVersion >= 18 Then
            m_intTableTotalRows = 18
        ElseIf MemoryVersion = 17 Then
            m_intTableTotalRows = 17
        Else
            m_intTableTotalRows = 14
        End If

    End Sub

    ''' <summary>
    ''' Rewrites the LangKey of the Stop_Attic_When_Fan_On metadata row so that its list of values
    ''' matches m_listFans. Any exception, including one raised when no row has that field name,
    ''' makes it return False.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            Dim row_selected As DataRow = Me.MetadataTable.Select(String.Format("{0}='{1}'", _
                                                                                "FieldName", _
                                                                                "Stop_Attic_When_Fan_On")).FirstOrDefault()
            Dim indexOfRowToReplace As Integer = Me.MetadataTable.Rows.IndexOf(row_selected)
            Dim newRow As DataRow = Me.MetadataTable.NewRow()
            ' Clones the original values into a new row, so the original stays untouched until it
            ' is removed.
            newRow.ItemArray = CType(Me.MetadataTable.Rows(indexOfRowToReplace).ItemArray.Clone(), Object())
            Dim langKeyPattern As String = CType(newRow("LangKey"), String)
            Dim langKeyValue As String
            ' A count above 1 means there is at least one tunnel or exhaust fan besides the none
            ' entry.
            If (m_listFans.Count > 1) Then
                langKeyValue = "<ListOfValues>LangKey_NONE:"
                ' Entries follow m_listFans order, so a list position chosen in the grid refers to
                ' the same index in m_listFans. Example: tunnel fan number 1 appends
                ' LangKey_ParametersOnly_2||$DeviceGroup_TunnelFan||1 followed by a colon.
                For Each fan_id As Integer In m_listFans
                    If (fan_id <> m_objDevicesGroupsManager.NONE_DEVICE_ID) Then
                        Dim device_num As Integer = m_objDevicesGroupsManager.DeviceNumber(fan_id)
                        If (m_objDevicesGroupsManager.GroupKeyName(CUInt(fan_id)) = "TunnelFan") Then
                            langKeyValue = langKeyValue & String.Format("LangKey_ParametersOnly_2{0}$DeviceGroup_TunnelFan{1}{2}", "||", "||", device_num) & ":"
                        ElseIf (m_objDevicesGroupsManager.GroupKeyName(CUInt(fan_id)) = "ExhaustFan") Then
                            langKeyValue = langKeyValue & String.Format("LangKey_ParametersOnly_2{0}$DeviceGroup_ExhaustFan{1}{2}", "||", "||", device_num) & ":"
                        End If
                    End If
                Next
                ' Drops the trailing colon left by the last entry. With tunnel fan 1 and exhaust
                ' fan 2 the result is
                ' <ListOfValues>LangKey_NONE:LangKey_ParametersOnly_2||$DeviceGroup_TunnelFan||1:LangKey_ParametersOnly_2||$DeviceGroup_ExhaustFan||2.
                langKeyValue = langKeyValue.Substring(0, langKeyValue.LastIndexOf(":"))
                newRow("LangKey") = langKeyPattern.Replace("<ListOfValues>", langKeyValue)
            Else
                ' With no fans, the list of values holds only the none entry.
                newRow("LangKey") = langKeyPattern.Replace("<ListOfValues>", "<ListOfValues>LangKey_NONE")
            End If
            ' The copy is inserted right after the original, and the original is then removed, so
            ' the new row ends up at the original index.
            Me.MetadataTable.Rows.InsertAt(newRow, indexOfRowToReplace + 1)
            Me.MetadataTable.Rows.RemoveAt(indexOfRowToReplace)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the limits for the edited row. The result object is shared and reset to 0 first, so
    ''' rows not matched below get 0 and 0 with an empty message. The field name in column 0 is cut
    ''' at the first dot before matching.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        ' Works on a copy of the table, so reading neighbouring rows does not change the grid.
        m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy()
        m_objCheckValidationResult.ErrorCode = 0

        m_objCheckValidationResult.ErrorMsg = ""
        Dim s As String = CType(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0), String).Split("."c)(0)
        Select Case s
            Case "Min_Attic_Temp"
                If m_objProgramSetup.VentMode = DalnoMex.VentMode.Open Then
                    ' Relies on Max_Attic_Temp being the next row, because the minimum must stay
                    ' 0.5 below it. Example: a maximum of 30 with a margin that converts to 0.5
                    ' gives an upper bound of 29.5. Open vent mode converts the margin as a
                    ' temperature with a floor of 0; other modes convert it as a difference and
                    ' allow down to -40.
                    m_objNumricMinMaxValue.MaxValue = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)) - TempToView(0.5, False)
                    m_objNumricMinMaxValue.MinValue = TempToView(0, False)
                Else
                    m_objNumricMinMaxValue.MaxValue = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)) - DiffToView(0.5)
                    m_objNumricMinMaxValue.MinValue = TempToView(-40, False)
                End If
            Case "Max_Attic_Temp"
                If m_objProgramSetup.VentMode = DalnoMex.VentMode.Open Then
                    m_objNumricMinMaxValue.MaxValue = TempToView(70, False)
                    ' Mirrors the minimum case: Max_Attic_Temp must stay 0.5 above the row before
                    ' it and may rise to 70, all in view units.
                    m_objNumricMinMaxValue.MinValue = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)) + TempToView(0.5, False)
                Else
                    m_objNumricMinMaxValue.MaxValue = TempToView(70, False)
                    m_objNumricMinMaxValue.MinValue = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)) + DiffToView(0.5)
                End If
            ' Fixed ranges converted as differences: -55.5 to 10 here and 0 to 10 for the heater
            ' difference.
            Case "Non_Brood_Area_Diff"
                m_objNumricMinMaxValue.MaxValue = DiffToView(10)
                m_objNumricMinMaxValue.MinValue = DiffToView(-55.5)
            Case "Rad_Heater_High_Diff"
                m_objNumricMinMaxValue.MaxValue = DiffToView(10)
                m_objNumricMinMaxValue.MinValue = DiffToView(0)
        End Select

        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Dispatches by memory version to one of three fixed row layouts. Below version 17 the attic
    ''' rows sit at 9 to 13; later layouts insert three curtain rows at 9 to 11 and shift the attic
    ''' rows to 12 to 16. Row order must match the metadata rows and UpdateStruct.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Select Case MemoryVersion

            Case 0 To 16
                ' Counts and times are copied as they are. Temperatures and differences are
                ' converted to user view units, and times of day pass through FromNumToTime.
                dg_table(0, 1, -1) = Me.m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On
                dg_table(1, 1, -1) = Me.m_objSysVentilationLevels.TunnelExitDelay
                dg_table(2, 1, -1) = Me.DiffToView(Me.m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff)
                dg_table(3, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.DelayTime
                dg_table(4, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.Duration
                dg_table(5, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.StopContFlag
                dg_table(6, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.Output
                dg_table(7, 1, -1) = Me.DiffToView(Me.m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                dg_table(8, 1, -1) = Me.m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
                dg_table(9, 1, -1) = Me.TempToView(Me.m_objSysVentAndCurtainLevels.AtticMinTemp, False)

                dg_table(10, 1, -1) = Me.TempToView(Me.m_objSysVentAndCurtainLevels.AtticMaxTemp, False)
                dg_table(11, 1, -1) = FromNumToTime(Me.m_objSysVentAndCurtainLevels.AtticFromTime)
                dg_table(12, 1, -1) = FromNumToTime(Me.m_objSysVentAndCurtainLevels.AtticToTime)
                ' Shows the fan's position in m_listFans. IndexOf returns -1 when the stored ID is
                ' not in the list, and UpdateStruct then keeps the stored ID.
                dg_table(13, 1, -1) = Me.m_listFans.IndexOf(Me.m_objSysVentAndCurtainLevels.AtticStopFanNew)

            Case 17 To 23
                Me.ConvertDataFromStructureToDataTable_MemVer17(dg_table, SelectedLanguage)
            Case Else
                Me.ConvertDataFromStructureToDataTable_MemVer24(dg_table, SelectedLanguage)
        End Select
    End Sub

    ''' <summary>
    ''' Layout for versions 17 to 23. It uses m_objSysCurtains, which exists only from version 17,
    ''' and the older attic levels object. Row 17 is filled only from version 18, matching the row
    ''' counts.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTable_MemVer17(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        dg_table(0, 1, -1) = Me.m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On
        dg_table(1, 1, -1) = Me.m_objSysVentilationLevels.TunnelExitDelay
        dg_table(2, 1, -1) = Me.DiffToView(Me.m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff)
        dg_table(3, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.DelayTime
        dg_table(4, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.Duration
        dg_table(5, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.StopContFlag
        dg_table(6, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.Output
        dg_table(7, 1, -1) = Me.DiffToView(Me.m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
        dg_table(8, 1, -1) = Me.m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time

        dg_table(9, 1, -1) = Me.m_objSysCurtains.m_structCurtain.MinPosition
        dg_table(10, 1, -1) = Me.m_objSysCurtains.m_structCurtain.StepsDelay
        dg_table(11, 1, -1) = Me.m_objSysCurtains.m_structCurtain.StepSizePercent
        dg_table(12, 1, -1) = Me.TempToView(Me.m_objSysVentAndCurtainLevels.AtticMinTemp, False)

        dg_table(13, 1, -1) = Me.TempToView(Me.m_objSysVentAndCurtainLevels.AtticMaxTemp, False)
        dg_table(14, 1, -1) = FromNumToTime(Me.m_objSysVentAndCurtainLevels.AtticFromTime)
        dg_table(15, 1, -1) = FromNumToTime(Me.m_objSysVentAndCurtainLevels.AtticToTime)
        dg_table(16, 1, -1) = Me.m_listFans.IndexOf(Me.m_objSysVentAndCurtainLevels.AtticStopFanNew)

        If MemoryVersion >= 18 Then
            dg_table(17, 1, -1) = Me.m_objSysVentAndCurtainLevels.Temp_Choice


        End If
    End Sub

    ''' <summary>
    ''' Layout for version 24 and later: the same rows as version 18, but the attic rows come from
    ''' the Ver7 object, whose temperature choice property is named TempChoice.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTable_MemVer24(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        dg_table(0, 1, -1) = Me.m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On
        dg_table(1, 1, -1) = Me.m_objSysVentilationLevels.TunnelExitDelay
        dg_table(2, 1, -1) = Me.DiffToView(Me.m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff)
        dg_table(3, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.DelayTime
        dg_table(4, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.Duration
        dg_table(5, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.StopContFlag
        dg_table(6, 1, -1) = Me.m_objSysStirFan.m_structSetStirFan.Output
        dg_table(7, 1, -1) = Me.DiffToView(Me.m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
        dg_table(8, 1, -1) = Me.m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time

        dg_table(9, 1, -1) = Me.m_objSysCurtains.m_structCurtain.MinPosition
        dg_table(10, 1, -1) = Me.m_objSysCurtains.m_structCurtain.StepsDelay
        dg_table(11, 1, -1) = Me.m_objSysCurtains.m_structCurtain.StepSizePercent
        dg_table(12, 1, -1) = Me.TempToView(Me.m_objSysVentAndCurtainLevelsVer7.AtticMinTemp, False)

        dg_table(13, 1, -1) = Me.TempToView(Me.m_objSysVentAndCurtainLevelsVer7.AtticMaxTemp, False)
        dg_table(14, 1, -1) = FromNumToTime(Me.m_objSysVentAndCurtainLevelsVer7.AtticFromTime)
        dg_table(15, 1, -1) = FromNumToTime(Me.m_objSysVentAndCurtainLevelsVer7.AtticToTime)
        dg_table(16, 1, -1) = Me.m_listFans.IndexOf(Me.m_objSysVentAndCurtainLevelsVer7.AtticStopFanNew)
        dg_table(17, 1, -1) = Me.m_objSysVentAndCurtainLevelsVer7.TempChoice

    End Sub

    ''' <summary>
    ''' Reverses ConvertDataFromStructureToDataTable row by row, writing into the linked objects'
    ''' structures, which TransmitData later sends. CByte and CShort throw an OverflowException for
    ''' a cell outside the target range, for example 300 in a byte field.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Select Case MemoryVersion

            Case 0 To 16
                Me.m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On = CByte(dg_table(0, 1, -1))
                Me.m_objSysVentilationLevels.TunnelExitDelay = CShort(dg_table(1, 1, -1))
                ' Difference and temperature cells go back to transmit units through
                ' DiffToTransmit and TempToTransmit, and time cells go back to numbers through
                ' FromTimeToNum.
                Me.m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff = Me.DiffToTransmit(CType(dg_table(2, 1, -1), Single))
                Me.m_objSysStirFan.m_structSetStirFan.DelayTime = CShort(dg_table(3, 1, -1))
                Me.m_objSysStirFan.m_structSetStirFan.Duration = CShort(dg_table(4, 1, -1))
                Me.m_objSysStirFan.m_structSetStirFan.StopContFlag = CByte(dg_table(5, 1, -1))
                Me.m_objSysStirFan.m_structSetStirFan.Output = CShort(dg_table(6, 1, -1))
                Me.m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = Me.DiffToTransmit(CType(dg_table(7, 1, -1), Single))
                Me.m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = CByte(dg_table(8, 1, -1))
                Me.m_objSysVentAndCurtainLevels.AtticMinTemp = Me.TempToTransmit(CType(dg_table(9, 1, -1), Single))
                Me.m_objSysVentAndCurtainLevels.AtticMaxTemp = Me.TempToTransmit(CType(dg_table(10, 1, -1), Single))
                Me.m_objSysVentAndCurtainLevels.AtticFromTime = CShort(FromTimeToNum(CStr(dg_table(11, 1, -1))))
                Me.m_objSysVentAndCurtainLevels.AtticToTime = CShort(FromTimeToNum(CStr(dg_table(12, 1, -1))))
                ' The cell holds a list position and is mapped back to a fan device ID; -1, a
                ' stored fan no longer in the list, keeps the stored ID.
                If CType(dg_table(13, 1, -1), Integer) >= 0 Then Me.m_objSysVentAndCurtainLevels.AtticStopFanNew = m_listFans.Item(CType(dg_table(13, 1, -1), Integer))
            Case 17 To 23
                Me.UpdateStruct_MemVer17(dg_table, AbortTransmit)
            Case Else
                Me.UpdateStruct_MemVer24(dg_table, AbortTransmit)
        End Select

    End Sub

    ''' <summary>
    ''' Row layout for versions 17 to 23. Row 17 is read only from version 18, because version 17
    ''' tables have 17 rows.
    ''' </summary>
    Public Sub UpdateStruct_MemVer17(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Me.m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On = CByte(dg_table(0, 1, -1))
        Me.m_objSysVentilationLevels.TunnelExitDelay = CShort(dg_table(1, 1, -1))
        Me.m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff = Me.DiffToTransmit(CType(dg_table(2, 1, -1), Single))
        Me.m_objSysStirFan.m_structSetStirFan.DelayTime = CShort(dg_table(3, 1, -1))
        Me.m_objSysStirFan.m_structSetStirFan.Duration = CShort(dg_table(4, 1, -1))
        Me.m_objSysStirFan.m_structSetStirFan.StopContFlag = CByte(dg_table(5, 1, -1))
        Me.m_objSysStirFan.m_structSetStirFan.Output = CShort(dg_table(6, 1, -1))
        Me.m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = Me.DiffToTransmit(CType(dg_table(7, 1, -1), Single))
        Me.m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = CByte(dg_table(8, 1, -1))

        Me.m_objSysCurtains.m_structCurtain.MinPosition = CByte(dg_table(9, 1, -1))
        Me.m_objSysCurtains.m_structCurtain.StepsDelay = CShort(dg_table(10, 1, -1))
        Me.m_objSysCurtains.m_structCurtain.StepSizePercent = CByte(dg_table(11, 1, -1))

        Me.m_objSysVentAndCurtainLevels.AtticMinTemp = Me.TempToTransmit(CType(dg_table(12, 1, -1), Single))
        Me.m_objSysVentAndCurtainLevels.AtticMaxTemp = Me.TempToTransmit(CType(dg_table(13, 1, -1), Single))

        Me.m_objSysVentAndCurtainLevels.AtticFromTime = CShort(FromTimeToNum(CStr(dg_table(14, 1, -1))))
        Me.m_objSysVentAndCurtainLevels.AtticToTime = CShort(FromTimeToNum(CStr(dg_table(15, 1, -1))))

        If CType(dg_table(16, 1, -1), Integer) >= 0 Then Me.m_objSysVentAndCurtainLevels.AtticStopFanNew = m_listFans.Item(CType(dg_table(16, 1, -1), Integer))
        If MemoryVersion >= 18 Then
            Me.m_objSysVentAndCurtainLevels.Temp_Choice = CByte(dg_table(17, 1, -1))
        End If

    End Sub

    ''' <summary>
    ''' Row layout for version 24 and later. Attic values are written into the Ver7 object, and row
    ''' 17 is always read, matching the 18-row table.
    ''' </summary>
    Public Sub UpdateStruct_MemVer24(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Me.m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On = CByte(dg_table(0, 1, -1))
        Me.m_objSysVentilationLevels.TunnelExitDelay = CShort(dg_table(1, 1, -1))
        Me.m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff = Me.DiffToTransmit(CType(dg_table(2, 1, -1), Single))
        Me.m_objSysStirFan.m_structSetStirFan.DelayTime = CShort(dg_table(3, 1, -1))
        Me.m_objSysStirFan.m_structSetStirFan.Duration = CShort(dg_table(4, 1, -1))
        Me.m_objSysStirFan.m_structSetStirFan.StopContFlag = CByte(dg_table(5, 1, -1))
        Me.m_objSysStirFan.m_structSetStirFan.Output = CShort(dg_table(6, 1, -1))
        Me.m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = Me.DiffToTransmit(CType(dg_table(7, 1, -1), Single))
        Me.m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = CByte(dg_table(8, 1, -1))

        Me.m_objSysCurtains.m_structCurtain.MinPosition = CByte(dg_table(9, 1, -1))
        Me.m_objSysCurtains.m_structCurtain.StepsDelay = CShort(dg_table(10, 1, -1))
        Me.m_objSysCurtains.m_structCurtain.StepSizePercent = CByte(dg_table(11, 1, -1))

        Me.m_objSysVentAndCurtainLevelsVer7.AtticMinTemp = Me.TempToTransmit(CType(dg_table(12, 1, -1), Single))
        Me.m_objSysVentAndCurtainLevelsVer7.AtticMaxTemp = Me.TempToTransmit(CType(dg_table(13, 1, -1), Single))

        Me.m_objSysVentAndCurtainLevelsVer7.AtticFromTime = CShort(FromTimeToNum(CStr(dg_table(14, 1, -1))))
        Me.m_objSysVentAndCurtainLevelsVer7.AtticToTime = CShort(FromTimeToNum(CStr(dg_table(15, 1, -1))))

        If CType(dg_table(16, 1, -1), Integer) >= 0 Then Me.m_objSysVentAndCurtainLevelsVer7.AtticStopFanNew = m_listFans.Item(CType(dg_table(16, 1, -1), Integer))

        Me.m_objSysVentAndCurtainLevelsVer7.TempChoice = CByte(dg_table(17, 1, -1))
    End Sub
    ''' <summary>
    ''' Looks values up by field name rather than row position, so it does not depend on the version
    ''' layout. It sets only the Min_Tun_Fan_On value, the tunnel exit delay, the non-brood
    ''' difference (converted back to transmit units) and the stir fan fields.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        Me.m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On = CByte(GetValueFromGridByName(dg_table, "SysPar_TimeTemp_MinTunFanOn", 0, 0, Nothing))
        Me.m_objSysVentilationLevels.TunnelExitDelay = CShort(GetValueFromGridByName(dg_table, "SysPar_TimeTemp_TunExitDelay", 0, 0, Nothing))
        Me.m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff = Me.DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "SysPar_TimeTemp_NonBroodDiff", 0, 0, Nothing)))
        Me.m_objSysStirFan.m_structSetStirFan.DelayTime = CShort(GetValueFromGridByName(dg_table, "SysPar_StirFan_DelayTime", 0, 0, Nothing))
        Me.m_objSysStirFan.m_structSetStirFan.Duration = CShort(GetValueFromGridByName(dg_table, "SysPar_StirFan_OnTime", 0, 0, Nothing))
        Me.m_objSysStirFan.m_structSetStirFan.StopContFlag = CByte(GetValueFromGridByName(dg_table, "SysPar_StirFan_OnTemp_Output", 0, 0, Nothing))
        Me.m_objSysStirFan.m_structSetStirFan.Output = CShort(GetValueFromGridByName(dg_table, "SysPar_StirFan_VarStirOutput", 0, 0, Nothing))
    End Sub

    ''' <summary>
    ''' This function inserts rows of current class to datagrid
    ''' </summary>
    ''' <param name="dg_table">DataGrid object</param>
    ''' <param name="row_num"> row num in the datagrid to insert , increased on the same value as number of rows added</param>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

        ' Adds three rows, each with its field name in column 0 and its current value in column 1:
        ' Min_Tun_Fan_On, the tunnel exit delay and the non-brood difference in view units.
        Dim dgTable As datagridTable = dg_table
        dg_table.AddRow()
        dgTable(row_num, 0, -1) = "SysPar_TimeTemp_MinTunFanOn"
        dgTable(increase(row_num), 1, -1) = Me.m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On
        dg_table.AddRow()
        dgTable(row_num, 0, -1) = "SysPar_TimeTemp_TunExitDelay"
        dgTable(increase(row_num), 1, -1) = Me.m_objSysVentilationLevels.TunnelExitDelay
        dg_table.AddRow()
        dgTable(row_num, 0, -1) = "SysPar_TimeTemp_NonBroodDiff"
        dgTable(increase(row_num), 1, -1) = DiffToView(Me.m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff)
    End Sub

#End Region

End Class
