' Presents a controller's serial settings (baud rate and identity) as an editable two-column table
' and, for memory versions 8 through 15, four extra rows that assign light dimmer devices to
' slots. InitializeTable builds the lookup between dimmer device IDs and their displayed numbers
' and records which devices are free. ConvertDataFromStructureToDataTable fills the grid and
' resets the free list, CheckValidation keeps slot choices unique as cells change, and
' UpdateStruct writes the grid back. CopyData and TransmitData then serialize the settings and
' push the dimmer slots through a separate LightDimmerComm object.
Imports DalnoMex
Imports SolnoLio
Imports System.Runtime.InteropServices
Imports SolnoLio.cTable

Public Class Serial
    Inherits cPlatinumProTable
    Private serial_com As Serial_Struct
    ''' <summary>
    ''' Created only for memory versions 8 to 15, so it stays Nothing otherwise and every dimmer
    ''' path checks the version or null first.
    ''' </summary>
    Private m_objLightDimmerComm As LightDimmerComm
    ''' <summary>
    ''' Maps each dimmer DeviceID to its displayed number; the first entry maps NONE_DEVICE_ID to
    ''' "0" so an empty slot can be shown and chosen.
    ''' </summary>
    Public m_strListLightDimmer As New List(Of KeyValuePair(Of Integer, String))
    ''' <summary>
    ''' The four slot assignments; index i belongs to grid row i + 2.
    ''' </summary>
    Private m_listIntLightDimmerID As New List(Of Integer)
    ''' <summary>
    ''' Devices not yet assigned to a slot; CheckValidation takes from and returns to this list so
    ''' two slots cannot hold the same device.
    ''' </summary>
    Private m_intAvalableLightDimmers As New List(Of Integer)
    ''' <summary>
    ''' Snapshot of the free list taken at initialization, used to restore it whenever the grid is
    ''' reloaded.
    ''' </summary>
    Private m_intAvalableLightDimmersCopy As New List(Of Integer)

    Public Sub New()
        m_intTableCommandID = 23
        _ShowColumnsHeader = False
        m_strTableName = "TableName_Communication"
    End Sub

    Public ReadOnly Property ID As Integer
        Get
            Return serial_com.Identity
        End Get
    End Property

    Public ReadOnly Property Baudrate As Integer
        Get
            Return serial_com.Baud_Rate
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal _
        TablePreferncesSet As Object, _
        Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        If m_intMemoryVersion >= 8 And m_intMemoryVersion < 16 Then

            ' The dimmer rows exist only in this version range, matching the 6-row layout in
            ' SetRowsAndColsNum.
            m_objLightDimmerComm = CreateObjectReference("LightDimmerComm", True, True)

            m_strListLightDimmer.Add(New KeyValuePair(Of Integer, String)(m_objDevicesGroupsManager.NONE_DEVICE_ID, 0))

            m_listIntLightDimmerID.Clear()

            Dim MaxDeviceNumber As Integer = m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Output)

            For i As Integer = 1 To MaxDeviceNumber
                Dim ldd As DalnoMex.DeviceID
                ldd.GroupID = CByte(m_objDevicesGroupsManager.GetGroupID("LightDimmer", TypeOfIO.Output))
                ' Displayed numbers are 1-based while device numbers are 0-based: display "1" is
                ' device number 0.
                ldd.DeviceNumber = CShort(i - 1)
                ldd.IOType = DeviceIOType.LightDimmer
                ' Devices already connected elsewhere never enter the free list, so they cannot be
                ' picked for a slot.
                If Not m_objDevicesGroupsManager.IsDeviceConnected(ldd.DeviceID) Then m_intAvalableLightDimmers.Add(ldd.DeviceID)
                m_strListLightDimmer.Add(New KeyValuePair(Of Integer, String)(ldd.DeviceID, i))

            Next

            m_intAvalableLightDimmersCopy.Clear()
            m_intAvalableLightDimmersCopy.AddRange(m_intAvalableLightDimmers)

        End If

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim data_index As Integer = 1
        ' Baud rate then identity: this order fixes the field layout in conv_buf and must match
        ' the controller's.
        Utilities.ElementConverterA(conv_buf, serial_com.Baud_Rate, data_direction, data_index)
        Utilities.ElementConverterA(conv_buf, serial_com.Identity, data_direction, data_index)
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UInt16) As Boolean

        ' If the base transfer fails, the dimmer data is not sent.
        If Not MyBase.TransmitData(Primery, offset) Then Return False

        If (m_objLightDimmerComm IsNot Nothing) Then
            m_objLightDimmerComm.LightDimmers.Clear()
            ' The slot list edited in CheckValidation replaces the comm object's list before it is
            ' serialized and sent with the same Primery and offset.
            m_objLightDimmerComm.LightDimmers.AddRange(m_listIntLightDimmerID)
            m_objLightDimmerComm.CopyData(DataDirection.SendToController)
            If Not m_objLightDimmerComm.TransmitData(Primery, offset) Then Return False
        End If

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If m_intMemoryVersion >= 8 And m_intMemoryVersion < 16 Then
            m_intTableTotalRows = 6
        Else
            m_intTableTotalRows = 2
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)

        dg_table(0, 1) = serial_com.Baud_Rate
        dg_table(1, 1) = serial_com.Identity

        If m_intMemoryVersion >= 8 And m_intMemoryVersion < 16 Then

            ' Restoring the snapshot drops free-list changes made by edits that were never saved.
            m_intAvalableLightDimmers.Clear()
            m_intAvalableLightDimmers.AddRange(m_intAvalableLightDimmersCopy)


            m_listIntLightDimmerID.Clear()
            m_listIntLightDimmerID.AddRange(m_objLightDimmerComm.LightDimmers)

            For i As Integer = 0 To 3

                ' select value form the combo by its Identity value
                dg_table(2 + i, 1) = m_strListLightDimmer.First(Function(x) x.Key = m_listIntLightDimmerID(i)).Value

            Next
        End If

        ' Refreshes help_array, which CheckValidation reads as each cell's previous value.
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult

        'when i change the value of 1 cell in the combobox, i try to update the LightDimmers list
        'by : checking the given value of the combobox, takeing it's index +1 (dou for Nun selection of value 0) and updating the value to the relvant list:

        ' 1. check the value change
        ' 2. change the value of the list the the requested index (point to the vlaue in the table)
        ' 3. update the table cells
        ' 4. when getting to the data to the databas, update the data from the table to the struct/class/list

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()

        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        Dim SafetyResult As CheckValidErrorCodes = CheckDefaultValidation(value)
        ' On a failed default check, help_array and the slot list are left untouched.
        If SafetyResult <> CheckValidErrorCodes.SUCCESS Then Return m_objCheckValidationResult

        If row_num >= 2 Then

            ' set the value of the m_LightDimmers in the needed index
            Dim deviceID As Integer

            ' "0" clears the slot: the device shown before the edit goes back to the free list and
            ' the slot becomes NONE_DEVICE_ID.
            If value = 0 Then

                deviceID = (From x As KeyValuePair(Of Integer, String) In m_strListLightDimmer Where x.Value = help_array(row_num, col_num)).Select(Function(u) u.Key)(0)
                m_intAvalableLightDimmers.Add(deviceID)
                m_listIntLightDimmerID(row_num - 2) = m_objDevicesGroupsManager.NONE_DEVICE_ID
                help_array(row_num, col_num) = value
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value

            Else

                ' Example: a slot showing "2" is changed to "4". If device 4 is free, it is taken,
                ' device 2 is returned to the free list and the slot stores device 4; if device 4
                ' is already used, the cell reverts to "2".
                deviceID = (From x As KeyValuePair(Of Integer, String) In m_strListLightDimmer Where x.Value = value).Select(Function(u) u.Key)(0)

                If m_intAvalableLightDimmers.Contains(deviceID) Then

                    m_intAvalableLightDimmers.Remove(deviceID)
                    Dim deviceIDReturned As Integer = (From x As KeyValuePair(Of Integer, String) In m_strListLightDimmer Where x.Value = help_array(row_num, col_num)).Select(Function(u) u.Key)(0)
                    ' The NONE entry is never put back into the free list.
                    If deviceIDReturned <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then m_intAvalableLightDimmers.Add(deviceIDReturned)

                    ' save this value as current (account for LightDimmers structure shift by 2
                    m_listIntLightDimmerID(row_num - 2) = deviceID

                    help_array(row_num, col_num) = value

                    ' 3. update the table cells

                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value

                Else

                    help_array(row_num, col_num) = TableDataBeforeChange(row_num)(col_num)
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = TableDataBeforeChange(row_num)(col_num)
                End If

            End If

        Else

            ' Rows 0 and 1 (baud rate, identity) are accepted as entered once the default check
            ' passes.
            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        End If

        Return m_objCheckValidationResult

    End Function

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' Outside versions 8 to 15 the four channel rows are removed so the metadata matches
            ' the 2-row layout.
            If m_intMemoryVersion < 8 Or m_intMemoryVersion >= 16 Then
                RemoveRowMDTByFieldName("Serial_Channel_A")
                RemoveRowMDTByFieldName("Serial_Channel_B")
                RemoveRowMDTByFieldName("Serial_Channel_C")
                RemoveRowMDTByFieldName("Serial_Channel_D")
            End If

            If isWeb Then
                ' The web view shows identity and baud rate as read-only.
                MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "Serial_Identity")).FirstOrDefault().Item("IsReadOnly") = "TRUE"
                MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "Serial_Baud_Rate")).FirstOrDefault().Item("IsReadOnly") = "TRUE"
            End If

            Return True
        Catch ex As Exception

            ' Any failure is logged and reported as False rather than thrown.
            Utilities.WriteErrorToFile("Serial", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Below version 8 the structure is not updated from the grid.
        If m_intMemoryVersion >= 8 Then

            ' CByte throws if a cell holds a value outside 0 to 255.
            serial_com.Baud_Rate = CByte(dg_table(0, 1))
            serial_com.Identity = CByte(dg_table(1, 1))

            If m_intMemoryVersion < 16 Then
                For i As Integer = 0 To 3
                    Dim tempByte As Byte = CByte(dg_table(2 + i, 1))
                    ' Each displayed number is mapped back to its DeviceID, and "0" maps to
                    ' NONE_DEVICE_ID. First throws if a value has no entry.
                    m_objLightDimmerComm.LightDimmers(i) = (From x As KeyValuePair(Of Integer, String) In m_strListLightDimmer Where x.Value = tempByte).First.Key
                Next
            End If
        End If
    End Sub

End Class
