' Holds, for each device row read from the controller, one byte per temperature-sensor slot that
' is 1 when that sensor is assigned to the device, and shows the rows as a grid of 0/1 columns.
' Received bytes are parsed into structTempDefinition rows and then indexed by
' SetTempDefinitionStructForDisplay. SetRowsAndColsNum merges the assigned sensor indices with the
' temperature group's device numbers into sorted column keys. AddDevicesRowsToMDT,
' ConvertDataFromStructureToDataTable and UpdateStruct all rely on those keys, so
' SetRowsAndColsNum must run first. UpdateStruct writes edited cells back into the same rows, and
' CopyDataForTransmit serializes them in the received layout.
Option Explicit On
Imports DalnoMex
Imports System.Runtime.InteropServices
Imports ControllerConfiguration

''' <summary>
''' Reading and writing the temperature definitions
''' </summary>
''' <remarks></remarks>
Public Class TempDefinition
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Working copy of the row being parsed, shown or edited. IsRadiant reads it, so it must hold
    ''' the row under test when IsRadiant is called.
    ''' </summary>
    Protected m_structTempDefinition As structTempDefinition
    ''' <summary>
    ''' Holds one entry per controller row, in received order. CopyDataForReceive adds
    ''' m_intTableTotalRows entries, each with MaxDevicesInGroup sensor bytes, and the other methods
    ''' index these entries by position.
    ''' </summary>
    Private m_listStructTempDefinition As New List(Of structTempDefinition)

    ''' <summary>
    ''' Maps each DeviceId to the sensor indices whose byte is 1. The inner value is always 1; only
    ''' the keys are read.
    ''' </summary>
    Private m_listStructTempDefinitionForDisplay As New Dictionary(Of Integer, Dictionary(Of Byte, Byte))
    ''' <summary>
    ''' Keyed by every column index in the union. The value is 1 when some row assigns that index
    ''' and 0 when the index comes only from the connected temperature devices.
    ''' </summary>
    Private m_listStructTempDefinitionUnion As New Dictionary(Of Integer, Integer)

    Private m_TempDefinitionIdxlist As New List(Of Integer)
    Private m_TempDefinitionUnionList As New List(Of Integer)

    ''' <summary>
    ''' Sorted keys of m_listStructTempDefinitionUnion. Their order fixes the grid column order
    ''' (column j is position + 1), and each key is used directly as an index into
    ''' TemperatureSensors.
    ''' </summary>
    Private m_listStructTempDefinitionUnionKeys As List(Of Integer)
    ''' <summary>
    ''' Untyped field. SetRowsAndColsNum fills it with the DeviceNumber of each device in the
    ''' temperature group.
    ''' </summary>
    Private TemperatureConnectedDevicesNumbers

    ''' <summary>
    ''' Class constuctor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        m_intTableCommandID = 53
        Me._ShowColumnsHeader = True
        Me.enable_send_to = True
        m_boolReadTableSizeFromController = True
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Len of a UInteger is 4, so a record is a 4-byte DeviceId followed by one byte per
        ' temperature slot; with 8 slots a record is 12 bytes. CopyDataForReceive uses this size
        ' to skip past a bad record.
        Me.m_intRecordSize = Len(m_structTempDefinition.DeviceId) + m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.Numbers)
    End Sub


    ''' <summary>
    ''' Copy data from the communication buffer to the structure
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub CopyDataForReceive()
        Dim from_arr As Integer
        Dim utmpDeviceId As UInteger
        Dim jj As UInteger
        Dim TempSensorIDX As Byte

        ' Offsets are 1-based. from_arr is not advanced here on success, so ElementConverterA must
        ' move it past each element it reads.
        from_arr = 1
        ' utmpDeviceId is a 1-based row counter; the DeviceId itself comes from the buffer.
        For utmpDeviceId = 1 To m_intTableTotalRows
            m_structTempDefinition = New structTempDefinition
            ' A row that fails to parse is logged and kept with its missing sensors set to 0, so
            ' the list always holds m_intTableTotalRows rows.
            Try
                ElementConverterA(conv_buf, m_structTempDefinition.DeviceId, DataDirection.FromConverterBuffer, from_arr)
                For jj = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.Numbers) - 1
                    ElementConverterA(conv_buf, TempSensorIDX, DataDirection.FromConverterBuffer, from_arr)
                    If m_structTempDefinition.TemperatureSensors Is Nothing Then m_structTempDefinition.TemperatureSensors = New List(Of Byte)
                    m_structTempDefinition.TemperatureSensors.Add(TempSensorIDX)
                Next
                m_listStructTempDefinition.Add(m_structTempDefinition)
            Catch ex As Exception
                WriteErrorToFile("TempDefinition", "CopyDataForReceive", _
                     m_intControllerID, m_intTableCommandID, ex.ToString)
                If m_structTempDefinition.TemperatureSensors Is Nothing Then m_structTempDefinition.TemperatureSensors = New List(Of Byte)
                While m_structTempDefinition.TemperatureSensors.Count < m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.Numbers)
                    m_structTempDefinition.TemperatureSensors.Add(0)
                End While
                m_listStructTempDefinition.Add(m_structTempDefinition)
                ' Resynchronizes to the start of the next record. For example, a failure on row 3
                ' with 12-byte records gives 1 + 3*12 = 37, where row 4 begins (rows start at 1,
                ' 13, 25 and 37).
                from_arr = 1 + CInt(utmpDeviceId) * m_intRecordSize
            End Try
        Next utmpDeviceId
        SetTempDefinitionStructForDisplay()
    End Sub

    ''' <summary>
    ''' Re-arrainge the structure for the table (can be done immidietly after reading and parsing 
    ''' the input buffer to the structures)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetTempDefinitionStructForDisplay()

        For Each _TempDefinition In m_listStructTempDefinition
            ' Dictionary.Add throws on a repeated key, so each DeviceId must occur only once in
            ' the table.
            m_listStructTempDefinitionForDisplay.Add(_TempDefinition.DeviceId, New Dictionary(Of Byte, Byte))
            For idx As Integer = 0 To _TempDefinition.TemperatureSensors.Count - 1
                ' Only a byte of exactly 1 marks a sensor. For example, sensors [0,1,0,2] give
                ' only key 1.
                If _TempDefinition.TemperatureSensors(idx) = 1 Then
                    m_listStructTempDefinitionForDisplay(_TempDefinition.DeviceId).Add(idx, 1)
                End If
            Next
        Next


    End Sub
    ''' <summary>
    ''' Copy data from the structure to the buffer that should be tranmitted to the controller.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub CopyDataForTransmit()
        ' Writes the same layout that CopyDataForReceive reads, starting at offset 1 and relying
        ' on ElementConverterA to advance idx.
        Dim idx As Integer = 1
        Dim i As Integer
        Dim j As Integer
        Dim TempSensorIDX As Byte

        ' Needs m_intTableTotalRows rows, each with MaxDevicesInGroup sensors. CopyDataForReceive
        ' provides this by padding any row that failed to parse.
        For i = 0 To m_intTableTotalRows - 1
            m_structTempDefinition = m_listStructTempDefinition(i)
            ElementConverterA(conv_buf, m_structTempDefinition.DeviceId, DataDirection.ToConverterBuffer, idx)
            For j = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.Numbers) - 1
                TempSensorIDX = m_structTempDefinition.TemperatureSensors(j)
                ElementConverterA(conv_buf, TempSensorIDX, DataDirection.ToConverterBuffer, idx)

            Next
        Next
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            Return AddDevicesRowsToMDT(TypeOfIO.Numbers)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Update the metadata table - ADD devices columns 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function AddDevicesRowsToMDT(ByVal deviceIOType As DalnoMex.TypeOfIO) As Boolean
        Dim MetadataRows As DataRow()

        Dim itemToReplicate As Integer = 0
        ' Template rows are those whose FieldName contains "Device". Sorting them by FromCol lets
        ' the running offset apply to later templates in column order.
        MetadataRows = Me.MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "Device"))
        Dim MetaDataSortedByColum As List(Of DataRow) = (From row In MetadataRows Order By row.Item("FromCol")).ToList()

        For indexRow As Integer = 0 To MetaDataSortedByColum.Count - 1
            Try
                ' itemToReplicate is the net number of columns added by earlier templates. Each
                ' template inserts one row per key and then removes itself, so with 3 keys a
                ' second template at FromCol 5 starts at 7.
                Dim fromCol As Integer = MetaDataSortedByColum(indexRow).Item("FromCol") + If(itemToReplicate > 0, itemToReplicate, 0)
                ' The index is looked up again on each pass because earlier insertions and
                ' removals shift row positions.
                Dim rowIndex As Integer = Me.MetadataTable.Rows.IndexOf(MetaDataSortedByColum(indexRow))
                Dim nameOfSensor As Object = MetaDataSortedByColum(indexRow).Item("FieldName")
                Dim sensorID As Object = nameOfSensor.Split("_")(1).Replace("Device", "")

                Dim listOfDevicesIDs As List(Of Integer) = m_objDevicesGroupsManager.GroupDevicesIDs(sensorID, deviceIOType, True)

                Dim counterInnerInsertion As Integer = 0

                ' Needs the keys from SetRowsAndColsNum. If they are unset, the loop throws, and
                ' the method logs the error and returns False.
                For Each deviceID As Integer In m_listStructTempDefinitionUnionKeys
                    Dim insertCol As Short = increase(fromCol)
                    Dim MyDataRow As DataRow = Me.MetadataTable.NewRow
                    MyDataRow.ItemArray = Me.MetadataTable.Rows(rowIndex).ItemArray.Clone
                    ' Keys are 0-based, so names and headers show key + 1. UpdateStruct subtracts
                    ' 1 when it reads the column name.
                    MyDataRow.Item("FieldName") = String.Concat(nameOfSensor, "_", deviceID + 1)
                    ' A header of "0" makes the copy show only the number; any other header gets
                    ' the number appended, so "T" with key 4 gives "T5".
                    MyDataRow.Item("HeaderText") = If(MyDataRow.Item("HeaderText") = "0", (deviceID + 1).ToString(), String.Format("{0}{1}", MyDataRow.Item("HeaderText"), deviceID + 1))
                    MyDataRow.Item("MobileHeaderText") = If(MyDataRow.Item("MobileHeaderText") = "0", (deviceID + 1).ToString(), String.Format("{0}{1}", MyDataRow.Item("MobileHeaderText"), deviceID + 1))
                    MyDataRow.Item("FromCol") = insertCol
                    MyDataRow.Item("ToCol") = insertCol
                    ' Copies are inserted after the template in key order, so removing the
                    ' template below leaves them in its place.
                    Me.MetadataTable.Rows.InsertAt(MyDataRow, rowIndex + 1 + increase(counterInnerInsertion))
                    itemToReplicate += 1
                Next
                itemToReplicate -= 1
                Me.MetadataTable.Rows.RemoveAt(rowIndex)

            Catch ex As Exception
                WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", _
                     m_intControllerID, m_intTableCommandID, ex.ToString)
                ' Stops at the first failing template. Rows already inserted or removed stay as
                ' they are.
                Return False
            End Try
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 0
        TemperatureConnectedDevicesNumbers = New List(Of Integer)
        m_objDevicesGroupsManager.GroupDevicesIDs(m_objDevicesGroupsManager.GetGroupID("Temperature", TypeOfIO.Numbers), TypeOfIO.Numbers, True).ForEach(Sub(x As Integer)
                                                                                                                                                              Dim myDeviceID As New DeviceID
                                                                                                                                                              myDeviceID.DeviceID = x
                                                                                                                                                              TemperatureConnectedDevicesNumbers.Add(myDeviceID.DeviceNumber)
                                                                                                                                                          End Sub)
        For i As Integer = 0 To m_listStructTempDefinitionForDisplay.Count - 1
            For idx As Integer = 0 To m_listStructTempDefinitionForDisplay.Values(i).Count - 1
                If Not m_TempDefinitionIdxlist.Contains(m_listStructTempDefinitionForDisplay.Values(i).Keys(idx)) Then
                    m_TempDefinitionIdxlist.Add(m_listStructTempDefinitionForDisplay.Values(i).Keys(idx))
                End If
            Next
        Next
        ' Sorting before Union matters, because Union keeps the first sequence's order and appends
        ' unseen connected numbers. For example, indices {2,0,5} sorted to [0,2,5] with numbers
        ' [1,2] give [0,2,5,1].
        m_TempDefinitionIdxlist.Sort()
        m_TempDefinitionUnionList = m_TempDefinitionIdxlist.Union(TemperatureConnectedDevicesNumbers).ToList

        ' Adds one column per union entry plus column 0 for the row caption, so the example above
        ' gives 5 columns.
        m_intTableTotalColumns = m_TempDefinitionUnionList.Count + 1

        For idx As Integer = 0 To m_TempDefinitionUnionList.Count - 1
            If m_TempDefinitionIdxlist.Contains(m_TempDefinitionUnionList(idx)) Then
                m_listStructTempDefinitionUnion.Add(m_TempDefinitionUnionList(idx), 1)

            Else
                m_listStructTempDefinitionUnion.Add(m_TempDefinitionUnionList(idx), 0)
            End If
        Next
        m_listStructTempDefinitionUnionKeys = m_listStructTempDefinitionUnion.Keys.ToList
        ' Sorting gives [0,1,2,5] for the example; this is the column order used by the grid and
        ' the metadata.
        m_listStructTempDefinitionUnionKeys.Sort()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim i As Integer, j As Integer
        Dim RowCaption As String = ""
        Dim GroupLangKey As String = ""
        Dim zoneName As String

        For i = 0 To m_intTableTotalRows - 1
            m_structTempDefinition = m_listStructTempDefinition(i)
            ' Chooses the caption by kind of device. A DeviceId that is not an existing group is a
            ' zone, group IDs 2 to 4 are radiant, and any other device gets a composed
            ' language-key string.
            If IsZone(m_structTempDefinition.DeviceId) Then
                RowCaption = Utilities.StringToCapitalFirstLetters(m_objDevicesGroupsManager.ZoneKeyName(m_structTempDefinition.DeviceId))
            ElseIf IsRadiant(m_structTempDefinition.DeviceId) Then
                RowCaption = MyBase.SetLanguageKey("LangKey_Radiant", New List(Of String)({m_objDevicesGroupsManager.DeviceNumber(m_structTempDefinition.DeviceId).ToString}))
            Else
                zoneName = m_objDevicesGroupsManager.GroupNameForDisplay(m_structTempDefinition.DeviceId, SelectedLanguage)
                ' Display names ending in "Open" use the HelperDeviceGroup_ prefix instead of
                ' DeviceGroup_.
                If zoneName.EndsWith("Open") Then GroupLangKey = String.Format("HelperDeviceGroup_{0}", zoneName) Else GroupLangKey = String.Format("DeviceGroup_{0}", zoneName)
                If m_objDevicesGroupsManager.GetDeviceCardType(m_structTempDefinition.DeviceId) = CARD_KIND.THERMOSTAT_DIGITAL Then
                    ' For group key DeviceGroup_X and device number 3, the caption is
                    ' "LangKey_ParametersOnly_3||~||$DeviceGroup_X||3". The non-thermostat form
                    ' uses _2 and drops the "~" part.
                    RowCaption = String.Format("LangKey_ParametersOnly_3{0}{1}{2}${3}{4}{5}", "||", "~", "||", GroupLangKey, "||", m_objDevicesGroupsManager.DeviceNumber(m_structTempDefinition.DeviceId))
                Else
                    RowCaption = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", GroupLangKey, "||", m_objDevicesGroupsManager.DeviceNumber(m_structTempDefinition.DeviceId))
                End If
            End If
            dg_table.Item(i, 0) = RowCaption

            j = 1
            ' Each key indexes TemperatureSensors directly, so every key must be below the row's
            ' sensor count.
            For Each TemperatureSensorID As Integer In m_listStructTempDefinitionUnionKeys
                If m_structTempDefinition.TemperatureSensors(TemperatureSensorID) = 1 Then
                    dg_table.AddData(1, i, j)
                Else
                    dg_table.AddData(0, i, j)
                End If
                j += 1
            Next
        Next

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, _
            Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer, j As Integer, TemperatureSensorID As Integer
        For i = 0 To m_listStructTempDefinition.Count - 1
            m_structTempDefinition = m_listStructTempDefinition(i)
            ' The row is removed here and reinserted at i after editing, so the list keeps its
            ' order and length.
            m_listStructTempDefinition.RemoveAt(i)
            j = 1
            For Each TemperatureSensorID In m_listStructTempDefinitionUnionKeys
                ' Clears the slot for this key before reading the cell, so an unassigned cell
                ' leaves it at 0.
                m_structTempDefinition.TemperatureSensors(TemperatureSensorID) = 0
                Dim charArray() As Char = dg_table.ColumnName(j).ToCharArray
                ' Concatenates every digit in the column name into one number, so the name must
                ' carry no digits besides the key + 1 suffix. For example, a suffix of 6 sets slot
                ' 5.
                Dim TemperatureSensorIDX As Integer = Val((New System.Text.StringBuilder(New String(charArray.Where(Function(ch) IsNumeric(ch)).ToArray())).ToString))
                ' Any cell text other than "False" or "0" counts as assigned.
                If dg_table.Item(i, j) <> "False" And dg_table.Item(i, j) <> "0" Then m_structTempDefinition.TemperatureSensors(TemperatureSensorIDX - 1) = 1
                j += 1
            Next
            m_listStructTempDefinition.Insert(i, m_structTempDefinition)
        Next

    End Sub
    Private Function IsZone(DeviceID As Integer) As Boolean
        Return Not m_objDevicesGroupsManager.IsGroupExist(DeviceID)
    End Function
    Private Function IsRadiant(DeviceID As Integer) As Boolean
        ' Tests m_structTempDefinition.DeviceId, not the argument. The only caller has just set
        ' that field to the same row, so the two values agree.
        Dim devId As New DeviceID With {.DeviceID = m_structTempDefinition.DeviceId}
        If devId.GroupID >= 2 And devId.GroupID <= 4 Then Return True Else Return False
    End Function

    ''' <summary>
    ''' One controller row: the device it applies to and one byte per temperature-sensor slot, where
    ''' 1 means assigned.
    ''' </summary>
    Public Structure structTempDefinition
        Public DeviceId As UInteger
        Public TemperatureSensors As List(Of Byte)
    End Structure

End Class
