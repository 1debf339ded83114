' Maps the controller's vent and curtain level table (command 55) between its raw buffer and a
' 30-row editing grid. InitializeTable counts the connected zone-inlet, vent, attic, curtain and
' tunnel devices that the program setup allows, and uses those counts to size the grid columns and
' the buffer. CopyDataForReceive then parses one record per device from conv_buf, and
' SetDevicesColumnIndex files each record under its grid column in a sorted list.
' ConvertDataFromStructureToDataTable and UpdateStruct move the target positions between that
' sorted list and the grid, while CopyDataForTransmit writes them back from the unsorted list in
' received order. Both lists share each record's position list, so grid edits reach the transmit
' path.
Imports System.Runtime.InteropServices
Imports DalnoMex
Imports DevicesGroupsManager

''' <summary>
''' Builds on cPlatinumProTable, whose inherited fields (conv_buf, help_array, m_objProgramSetup,
''' m_objDevicesGroupsManager and the table size fields) these overrides fill and read.
''' </summary>
Public Class VentAndCurtainLevelsLayers
    Inherits cPlatinumProTable

#Region "..Constants.."

    Protected Const AVG_VENT As Short = -1
    ''' <summary>
    ''' Same column that SetDevicesColumnIndex gives the record without a connected device, which is
    ''' labelled "Inlet Avg.".
    ''' </summary>
    Protected Const AVG_VENT_COLUMN As Short = 2
    ''' <summary>
    ''' Grid column 0 holds the level number and column 1 the tunnel-level flag, so device columns
    ''' begin at 2; InitializeTable also starts its column count from this value.
    ''' </summary>
    Protected Const DEVICES_START_COLUMN As Byte = 2
    Protected Const NON_DEVICES_COLUMNS As Integer = 2

#End Region

#Region "..Variables.."

    ''' <summary>
    ''' One controller record: a device id or the not-connected marker, its 30 target positions, and
    ''' the grid column and header worked out after reading.
    ''' </summary>
    Structure VentAndCurtain
        Public VentType As Integer
        ''' <summary>
        ''' List is a reference type, so copies of the structure share it; edits made through the
        ''' sorted list's copy are therefore seen through m_listStructVentAndCurtain.
        ''' </summary>
        Public listTargetPosition As List(Of Byte)
        Public DeviceColumnIndex As Byte
        Public DeviceColumnHeader As String


        ''' <summary>
        ''' Creates listTargetPosition; a parameter is needed because a Visual Basic structure
        ''' cannot declare a parameterless Sub New.
        ''' </summary>
        Public Sub New(ByVal stam As Byte)
            listTargetPosition = New List(Of Byte)
        End Sub

        Public Sub SetColumnIndex(ByVal ColIndex As Byte)
            DeviceColumnIndex = ColIndex
        End Sub
    End Structure

    ''' <summary>
    ''' Records in the order they arrive in the controller buffer; CopyDataForTransmit writes them
    ''' back in this same order.
    ''' </summary>
    Protected m_listStructVentAndCurtain As List(Of VentAndCurtain)
    ''' <summary>
    ''' The same records keyed by grid column index, so enumeration follows column order; keys must
    ''' be unique because SortedList.Add throws on a duplicate key.
    ''' </summary>
    Protected m_SortedstructVentAndCurtain As SortedList(Of Short, VentAndCurtain)
    ''' <summary>
    ''' Column counts per device group, set by InitializeTable and summed in SetDevicesColumnIndex
    ''' to find where each group's block of columns starts; the zone-inlet count includes the
    ''' average column.
    ''' </summary>
    Protected m_intNumberOfZoneInlet As Short
    Protected m_intNumberOfCurtains As Short
    Protected m_intNumberOfTunnel As Short
    Protected m_intNumberOfAttic As Short
    Protected m_intNumberOfVent As Short
    ''' <summary>
    ''' Device number of the first record seen per group in CopyDataForReceive, where zero means
    ''' none seen yet; SetDevicesColumnIndex restarts its per-group counter when it meets this
    ''' device.
    ''' </summary>
    Protected m_intFirstZoneDeviceNumber As Short
    Protected m_intFirstCurtainDeviceNumber As Short
    Protected m_intFirstTunnelDeviceNumber As Short
    ''' <summary>
    ''' Number of records to parse, which is the device columns only: the total columns minus the
    ''' two leading columns.
    ''' </summary>
    Protected m_intTotalDevicesForRead As Short

#End Region

#Region "..Public Methods.."

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_listStructVentAndCurtain = New List(Of VentAndCurtain)
        m_SortedstructVentAndCurtain = New SortedList(Of Short, VentAndCurtain)
        ' This command ID also tags every error-log entry written by this class.
        m_intTableCommandID = 55
        _ShowColumnsHeader = True
        enable_send_to = True
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Call MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The column count starts with the level and tunnel-flag columns and grows by each
        ' qualifying group's device count below.
        m_intTableTotalColumns = DEVICES_START_COLUMN
        ' 34 bytes per record matches a four-byte UInt32 device id followed by the 30 one-byte
        ' target positions parsed in CopyDataForReceive.
        m_intRecordSize = 34

        If m_objProgramSetup.MinimumVentilation = YES_NO.Yes Then

            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ZoneInletOpen", TypeOfIO.Input) Then
                ' One column holds the inlet average; in ChooseDevices mode each connected
                ' zone-inlet device adds its own column, so two devices give
                ' m_intNumberOfZoneInlet = 3.
                m_intNumberOfZoneInlet = 1
                If m_objProgramSetup.ZoneInletOpMode = ZoneInletOperationMode.ChooseDevices Then
                    m_intNumberOfZoneInlet += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ZoneInletOpen", TypeOfIO.Input)
                End If
                m_intTableTotalColumns += m_intNumberOfZoneInlet
            End If

            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("InletOpen", TypeOfIO.Input) Then
                ' All InletOpen devices share a single column, which is why
                ' GetGridColumnHeaderString leaves the device number off that header.
                m_intNumberOfVent = 1
                m_intTableTotalColumns += m_intNumberOfVent 'Vent
            End If

            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("AtticOpen", TypeOfIO.Input) Then
                m_intNumberOfAttic = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("AtticOpen", TypeOfIO.Input)
                m_intTableTotalColumns += m_intNumberOfAttic
            End If
        End If

        ' Each comparison is evaluated as (NaturalVentilation = mode) = True, so curtains are
        ' counted when NaturalVentilation equals either listed mode.
        If (m_objProgramSetup.NaturalVentilation = DalnoMex.NaturalVent.WithoutBaseMinimumVent = True _
                    Or m_objProgramSetup.NaturalVentilation = DalnoMex.NaturalVent.WithoutBaseMinimumVent = True _
                    Or m_objProgramSetup.NaturalVentilation = DalnoMex.NaturalVent.WithBaseMinimumVent = True) Then
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("CurtainOpen", TypeOfIO.Input) Then
                m_intNumberOfCurtains = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.Input)
                m_intTableTotalColumns += m_intNumberOfCurtains
            End If
        End If


        ' Tunnel devices need a connected TunnelOpen input and either tunnel ventilation or
        ' side-vent selection enabled.
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelOpen", TypeOfIO.Input) _
           AndAlso (m_objProgramSetup.TunnelVentilation = YES_NO.Yes _
                    Or m_objProgramSetup.SideVentSelection = YES_NO.Yes) Then
            m_intNumberOfTunnel = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.Input)
            m_intTableTotalColumns += m_intNumberOfTunnel
        End If

        ' Example: an average plus two zone devices, one vent and two tunnels give 2+3+1+2 = 8
        ' columns, 8*34 = 272 bytes and 6 records to read.
        m_intTotalTableDataSize = m_intTableTotalColumns * m_intRecordSize
        m_intTotalDevicesForRead = m_intTableTotalColumns - DEVICES_START_COLUMN
    End Sub

    ''' <summary>
    ''' Header is the group display name plus a space and the device number; a group whose key
    ''' contains INLET but not ZONE (InletOpen) gets the name alone, while ZoneInletOpen device 2
    ''' ends in " 2".
    ''' </summary>
    Protected Sub GetGridColumnHeaderString(ByVal DeviceID As UInt32, ByRef ColumnHeader As String)
        Dim strDeviceNumber As String = " " & m_objDevicesGroupsManager.DeviceNumber(DeviceID)

        If m_objDevicesGroupsManager.GroupKeyName(DeviceID).ToUpper.Contains("INLET") _
            And Not m_objDevicesGroupsManager.GroupKeyName(DeviceID).ToUpper.Contains("ZONE") Then
            strDeviceNumber = ""
        End If

        ColumnHeader = m_objDevicesGroupsManager.GroupNameForDisplay(DeviceID) & strDeviceNumber
    End Sub

    ''' <summary>
    ''' Mthod reads data from controller and saves it to a structure.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Try
            Dim Data As Byte
            Dim DeviceID As UInt32 = Nothing
            ' Read cursor into conv_buf; it is never advanced here, so each ElementConverterA call
            ' must move it past the element read to keep the id and positions of each record in
            ' sequence.
            Dim i As Integer = 1
            Dim Param As VentAndCurtain
            Dim strKeyName As String = ""

            ' One pass per record counted by InitializeTable, so the buffer layout must match that
            ' count.
            For j As Integer = 0 To m_intTotalDevicesForRead - 1
                ' A new structure on each pass gives every record its own position list.
                Param = New VentAndCurtain(30)
                Call Utilities.ElementConverterA(conv_buf, DeviceID, DataDirection.ReadFromController, i)
                Param.VentType = DeviceID

                If Param.VentType <> Utilities.NOT_CONNECTED_IO Then
                    strKeyName = m_objDevicesGroupsManager.GroupKeyName(Param.VentType)
                End If

                Select Case strKeyName
                    Case "ZoneInletOpen"
                        ' Only the first device number met per group is kept;
                        ' SetDevicesColumnIndex uses it to restart column numbering for that
                        ' group.
                        If m_intFirstZoneDeviceNumber = 0 Then
                            m_intFirstZoneDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(Param.VentType)
                        End If
                    Case "TunnelOpen"
                        If m_intFirstTunnelDeviceNumber = 0 Then
                            m_intFirstTunnelDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(Param.VentType)
                        End If
                    Case "CurtainOpen"
                        If m_intFirstCurtainDeviceNumber = 0 Then
                            m_intFirstCurtainDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(Param.VentType)
                        End If

                End Select

                ' Exactly 30 positions per record, one for each grid row set by SetRowsAndColsNum.
                For k As Byte = 1 To 30
                    Call Utilities.ElementConverterA(conv_buf, Data, DataDirection.ReadFromController, i)

                    Param.listTargetPosition.Add(Data)
                Next

                If Param.VentType <> Utilities.NOT_CONNECTED_IO Then
                    Call GetGridColumnHeaderString(Param.VentType, Param.DeviceColumnHeader)
                Else
                    Param.DeviceColumnHeader = "Inlet Avg."
                End If

                m_listStructVentAndCurtain.Add(Param)
            Next

            ' Column indexes depend on the first-device numbers gathered above, so this runs only
            ' after every record has been parsed.
            SetDevicesColumnIndex()
        Catch ex As Exception
            ' Logs the failure and rethrows it, so the caller still sees the exception.
            Call Utilities.WriteErrorToFile("VentAndCurtainLevelsLayers", "CopyDataForReceive", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Method converts data from struct to array of bytes for send to controller.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Try
            Dim i As Integer = 1
            Dim Data As Integer

            ' Each record is written as its id widened to Integer followed by its positions,
            ' mirroring the layout CopyDataForReceive parsed; edited positions arrive through the
            ' shared lists that UpdateStruct writes.
            For Each Param As VentAndCurtain In m_listStructVentAndCurtain
                Data = Param.VentType
                Utilities.ElementConverterA(conv_buf, Data, DataDirection.CopyToController, i)

                For Each target As Byte In Param.listTargetPosition
                    Utilities.ElementConverterA(conv_buf, target, DataDirection.CopyToController, i)
                Next

            Next

        Catch ex As Exception
            Call Utilities.WriteErrorToFile("VentAndCurtainLevelsLayers", "CopyDataForTransmit", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Assigns each record a grid column: the average record gets column 2, then come zone devices,
    ''' attic devices, the vent, tunnel devices and curtains, each block starting after the counts
    ''' of the blocks before it.
    ''' </summary>
    Protected Overridable Sub SetDevicesColumnIndex()
        ' count is shared by the zone, tunnel and curtain cases and reset when a group's first
        ' device is met, so that device must come before the rest of its group.
        Dim count As Byte
        Dim atticCount As Byte = 0
        Dim colIndex As Byte = 1
        Dim strKeyName As String = ""

        For Each Param As VentAndCurtain In m_listStructVentAndCurtain
            If Param.VentType = Utilities.NOT_CONNECTED_IO Then
                ' Column 2 is the inlet-average column.
                colIndex = 2
            Else
                strKeyName = m_objDevicesGroupsManager.GroupKeyName(Param.VentType)
            End If

            Select Case strKeyName
                Case "ZoneInletOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(Param.VentType) = m_intFirstZoneDeviceNumber Then
                        count = 0
                    End If
                    ' Zone devices start one past column 2, which the average record holds, so two
                    ' devices take columns 3 and 4.
                    colIndex = DEVICES_START_COLUMN + 1 + count
                    count += 1
                Case "AtticOpen"
                    colIndex = DEVICES_START_COLUMN + m_intNumberOfZoneInlet + atticCount  'Each attic device takes its own column
                    atticCount += 1
                Case "InletOpen"
                    colIndex = DEVICES_START_COLUMN + m_intNumberOfZoneInlet + m_intNumberOfAttic
                Case "TunnelOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(Param.VentType) = m_intFirstTunnelDeviceNumber Then
                        count = 0
                    End If
                    ' Example with 3 zone columns, 2 attic devices and 1 vent: attic takes columns
                    ' 5 and 6, the vent 7, tunnels start at 8, and curtains follow the last
                    ' tunnel.
                    colIndex = DEVICES_START_COLUMN + m_intNumberOfZoneInlet + m_intNumberOfAttic + m_intNumberOfVent + count
                    count += 1
                Case "CurtainOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(Param.VentType) = m_intFirstCurtainDeviceNumber Then
                        count = 0
                    End If
                    colIndex = DEVICES_START_COLUMN + m_intNumberOfZoneInlet + m_intNumberOfAttic + m_intNumberOfVent + m_intNumberOfTunnel + count
                    count += 1
            End Select

            ' Param is a copy of the list element because VentAndCurtain is a structure, so the
            ' index is stored only in the copy added to the sorted list; that copy still shares
            ' its position list with the original.
            Param.DeviceColumnIndex = colIndex
            ' A repeated column index makes SortedList.Add throw, which aborts the receive.
            m_SortedstructVentAndCurtain.Add(colIndex, Param)
        Next
    End Sub

    ''' <summary>
    ''' Removes metadata rows for controls that do not apply to this controller type, setup or set
    ''' of connected devices, then lays out the remaining rows; it returns False after logging if
    ''' anything throws.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' Inlet-average and zone-inlet rows are kept only for the 5 ET and 2 ET types.
            If m_enumPlatinumType <> ControllerTables.ePlatinumTable.PLATINUM_5_ET AndAlso
                 m_enumPlatinumType <> ControllerTables.ePlatinumTable.PLATINUM_2_ET Then
                Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_InletAvg")
                Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_ZoneInletOpenDevice")
            End If

            If m_enumPlatinumType = ControllerTables.ePlatinumTable.PLATINUM_5_ET Or
                m_enumPlatinumType = ControllerTables.ePlatinumTable.PLATINUM_2_ET Then
                If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ZoneInletOpen", TypeOfIO.Input) Then
                    Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_InletAvg")
                    Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_ZoneInletOpenDevice")
                ElseIf m_objProgramSetup.ZoneInletOpMode = ZoneInletOperationMode.Average Then
                    Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_ZoneInletOpenDevice")
                End If
            End If

            If m_objProgramSetup.TunnelVentilation = YES_NO.No Then
                Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_TunnelOpenDevice")
            End If
            AddDevicesRowsToMDT(TypeOfIO.Input)

            If m_objProgramSetup.MinimumVentilation = YES_NO.No Then
                Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_Attic")
                Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_Vent")
                Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_InletAvg")
                Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_ZoneInletOpenDevice")
            End If

            If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("AtticOpen", TypeOfIO.Input) Then
                Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_Attic")
            End If

            If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("InletOpen", TypeOfIO.Input) Then
                Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_Vent")
            End If

            If m_objProgramSetup.NaturalVentilation = YES_NO.No Then
                Call RemoveRowMDTByFieldName("VentAndCurtainLevelsBro_CurtainOpenDevice")
            End If

            Call ReorganiseMDT(MDT_ScreenTemplate.DevicesTable)

            Return True
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("VentAndCurtainLevelsLayers", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            Return False
        End Try
    End Function
    Protected Overrides Function RemoveRowMDTByFieldName(ByVal fieldName As String) As Boolean
        Dim foundRows As List(Of DataRow)

        Try
            ' LIKE 'name%' matches every field name starting with fieldName, so one call can
            ' remove several rows; Select returns an array, so removing rows from the table does
            ' not disturb the loop.
            foundRows = Me.MetadataTable.Select(String.Format("{0} LIKE '{1}%'", "FieldName", fieldName)).ToList

            For Each rowToDelete As DataRow In foundRows
                Me.MetadataTable.Rows.Remove(rowToDelete)
            Next

            Return True
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("VentAndCurtainLevelsLayers", "RemoveRowMDTByFieldName", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Method converts data from structure to datagridview dable.
    ''' </summary>
    ''' <param name="dg_table">datagridview table that data will insert to</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Dim index As Integer
        Dim columnIndex As Integer = 2

        Try
            ' Two columns means no device group qualified in InitializeTable, so there is nothing
            ' to fill.
            If m_intTableTotalColumns = 2 Then Exit Sub  'cause the table not have to display
            For index = 0 To m_intTableTotalRows - 1
                dg_table.AddData(index + 1, index, 0)
                ' Column 1 flags levels at or above FirstTunnelLevel, and zero disables the flag;
                ' for example, FirstTunnelLevel 20 flags rows 19 to 29, which are levels 20 to 30.
                dg_table.AddData(IIf(index + 1 >= m_objProgramSetup.FirstTunnelLevel And m_objProgramSetup.FirstTunnelLevel <> 0, 1, 0), index, 1)
            Next

            ' Sorted keys run contiguously from 2, so the running columnIndex lines up with each
            ' record's DeviceColumnIndex.
            For Each Param As VentAndCurtain In m_SortedstructVentAndCurtain.Values
                For i As Integer = 0 To Param.listTargetPosition.Count - 1
                    dg_table.AddData(Param.listTargetPosition(i), i, columnIndex)
                Next
                columnIndex += 1
            Next

            ' help_array is what CheckValidation restores a rejected cell to, so it is refreshed
            ' once the grid is filled.
            Call MyBase.UpdateHelpArray(dg_table)
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("VentAndCurtainLevelsLayers", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Method will update the structure from the changes in the datagridview table.
    ''' </summary>
    ''' <param name="dg_table">datagridview table</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim row As Integer
        Dim column As Integer
        Dim Param As VentAndCurtain

        Try
            ' Grid column c maps to the (c-2)th sorted key, which is column c itself because the
            ' keys start at 2 with no gaps.
            For column = 2 To m_intTableTotalColumns - 1
                Param = m_SortedstructVentAndCurtain(m_SortedstructVentAndCurtain.Keys(column - 2))

                For row = 0 To m_intTableTotalRows - 1
                    ' Writes through the position list shared with m_listStructVentAndCurtain, so
                    ' the next transmit sends the edited value; the 0-100 validation keeps the
                    ' value within Byte range.
                    Param.listTargetPosition(row) = dg_table.Item(row, Param.DeviceColumnIndex, -1)
                Next
            Next
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("VentAndCurtainLevelsLayers", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Column 0 holds level numbers and reports a range of 0-0, while every other column, including
    ''' the tunnel flag, reports 0-100; the same shared object is returned on each call.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = CStr(0)
        m_objNumricMinMaxValue.MinValue = CStr(0)
        m_objNumricMinMaxValue.Message = ""

        If col_num = 0 Then
            Return m_objNumricMinMaxValue
        End If

        m_objNumricMinMaxValue.MaxValue = CStr(100)
        Return m_objNumricMinMaxValue
    End Function   'GetMinMaxValue

    ''' <summary>
    ''' Check that the value that getting from datagridview is valid for setting.
    ''' </summary>
    ''' <param name="value">The value to check.</param>
    ''' <param name="row_num">The row number of the cell.</param>
    ''' <param name="col_num">The col number of the cell.</param>
    ''' <remarks></remarks>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 100
        Call m_objCheckValidationResult.Reset(TableDataBeforeChange)

        ' A value failing the default, minus or numeric checks is replaced by the last accepted
        ' value from help_array, with no error set; only an out-of-range value sets an error.
        Dim check_result = MyBase.CheckDefaultValidation(value)
        If check_result <> CheckValidErrorCodes.Success Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        If Not Utilities.CheckMinus(value) Or Not IsNumeric(value) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        If Utilities.CheckMinMaxValue(value, MinValue, MaxValue) = True Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            help_array(row_num, col_num) = value

            ' In ChooseDevices mode a value typed into the average column is copied to the
            ' zone-device columns after it, so with m_intNumberOfZoneInlet 3, column 2 is copied
            ' into columns 3 and 4.
            If m_objProgramSetup.ZoneInletOpMode = ZoneInletOperationMode.ChooseDevices _
                AndAlso col_num = DEVICES_START_COLUMN Then
                For i As Integer = 1 To m_intNumberOfZoneInlet - 1
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num + i) = value
                    help_array(row_num, col_num + i) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num + i)
                Next
            End If
        Else
            m_objCheckValidationResult.SetError(MinValue, MaxValue, CheckValidErrorCodes.ErrorOutRangeValue, "LangKey_CheckValidMsg")
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        End If

        Return m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' Initialize the size of help_array and datagridview table.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        ' 30 rows, one per target position in each record; the column count comes from
        ' InitializeTable instead.
        m_intTableTotalRows = 30
    End Sub

    ''' <summary>
    ''' Check if one or more of the curtain devices are connected.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function TableMenuCanBeDisplay() As String
        ' Returns an empty language key when the table may open, with
        ' m_boolVentAndCurtainTableCanOpen set; otherwise it returns the key of a message
        ' explaining why the table cannot open.
        Dim LangKey As String = String.Empty
        Dim AvailableDeviceToOpen As Boolean

        m_boolVentAndCurtainTableCanOpen = False

        Dim listDevicesGroup As New List(Of String)
        Dim isExtendedVent As Boolean = False
        ' The candidate groups follow which ventilation modes are enabled.
        If MyBase.MinimumVentilation = YES_NO.Yes Then
            listDevicesGroup.AddRange({"InletOpen", "AtticOpen"})
        End If

        If MyBase.TunnelVentilation = YES_NO.Yes Then
            listDevicesGroup.AddRange({"TunnelOpen"})
        End If


        ' Memory versions 0 to 7 decide curtains by controller type and mode alone; later versions
        ' also require a connected curtain input.
        Select Case MyBase.MemoryVersion
            Case 0 To 7
                If (m_enumPlatinumType = ControllerTables.ePlatinumTable.PLATINUM_6_ET _
                   Or m_enumPlatinumType = ControllerTables.ePlatinumTable.PLATINUM_7_ET) Then
                    If MyBase.NaturalVentilation = DalnoMex.NaturalVent.WithoutBaseMinimumVent Or MyBase.NaturalVentilation = DalnoMex.NaturalVent.WithBaseMinimumVent _
                      Then
                        listDevicesGroup.AddRange({"CurtainOpen"})
                    End If
                ElseIf MyBase.NaturalVentilation = YES_NO.Yes Then
                    listDevicesGroup.AddRange({"CurtainOpen"})
                End If
            Case Else
                If MyBase.NaturalVentilation = DalnoMex.NaturalVent.WithoutBaseMinimumVent _
                    Or MyBase.NaturalVentilation = DalnoMex.NaturalVent.WithBaseMinimumVent Then
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("CurtainOpen", TypeOfIO.Input) Then
                        listDevicesGroup.AddRange({"CurtainOpen"})
                    End If
                End If
        End Select


        If m_enumPlatinumType = ControllerTables.ePlatinumTable.PLATINUM_5_ET Or
            m_enumPlatinumType = ControllerTables.ePlatinumTable.PLATINUM_2_ET Then
            'insert zone inlet to the relevant devices
            listDevicesGroup.Add("ZoneInletOpen")
        End If

        ' With no candidate group, the not-defined key is returned when SideVentSelection is Yes
        ' or No, otherwise an empty key, while the open flag stays False.
        If listDevicesGroup.Count = 0 Then
            If m_objProgramSetup.SideVentSelection = YES_NO.No Or m_objProgramSetup.SideVentSelection = YES_NO.Yes Then
                LangKey = "LangKey_VentModeNotDefine"
            End If

            Return LangKey
        End If

        ' The first candidate group with a connected input opens the table.
        For Each deviceGroup As String In listDevicesGroup
            AvailableDeviceToOpen = m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(deviceGroup, TypeOfIO.Input)

            If AvailableDeviceToOpen Then
                m_boolVentAndCurtainTableCanOpen = True
                Return LangKey
            End If
        Next


        If Not m_boolVentAndCurtainTableCanOpen Then
            If listDevicesGroup.Contains("TunnelCurtainOpen") Then
                m_boolVentAndCurtainTableCanOpen = True
                Return LangKey
            Else
                LangKey = "LangKey_NoCurtainDeviceDefineLayers"
            End If
        End If

        ' The group count refines the message: three groups give the inlet message, four choose by
        ' isExtendedVent, and any other count keeps the curtain message set above.
        If Not m_boolVentAndCurtainTableCanOpen Then
            Select Case listDevicesGroup.Count
                Case 3  'Min vent only
                    LangKey = "LangKey_NoInletDefineMsg"
                Case 4 'Min and open sides
                    If isExtendedVent Then
                        LangKey = "LangKey_NoTunnelInletDefine"
                    Else
                        LangKey = "LangKey_NoCurtainsDefine"
                    End If
            End Select
        End If

        Return LangKey
    End Function

#End Region

End Class
