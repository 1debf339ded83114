' Holds a feed inventory table of one record per silo (device id, channel, weight) plus one
' active-silo device id, exchanged with the controller as a byte buffer and shown as a two-column
' grid. InitializeTable builds the active-feeder choices and the data size. PrepareMDT then
' reshapes the metadata rows, so InitializeTable must run first. Received bytes fill a dictionary
' keyed by silo number 1 to N, which the grid, update and transmit methods index directly. The
' active-silo row exists only while no Silo-group device is connected as IO; otherwise only
' weights are edited.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class Sys_NewFeedInventory
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Field order here is the order in which each record is read from and written to the buffer.
    ''' </summary>
    Protected Structure structFeedInventorySetPoint
        Dim DeviceID As Integer
        Dim SiloChannel As Short
        Dim SiloWeight As Single
    End Structure
    ''' <summary>
    ''' Keyed by silo number starting at 1, and rebuilt on every receive. Because the values are
    ''' structures, an edit copies the entry, changes the copy and stores it again under the same
    ''' key.
    ''' </summary>
    Dim m_listObjSiloData As New Dictionary(Of Integer, structFeedInventorySetPoint)

    ''' <summary>
    ''' Combobox captions for the active-silo row; the selected index is looked up in
    ''' m_intListActiveFeeder to get the device id.
    ''' </summary>
    Dim m_strListActiveFeeder As List(Of String) = New List(Of String)
    Dim m_intListActiveFeeder As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Scratch record reused by every method that reads or edits an entry, so its contents only
    ''' matter within one call.
    ''' </summary>
    Dim m_objSiloData As structFeedInventorySetPoint
    ''' <summary>
    ''' Raw device id of the active silo, sent after all silo records; "none" is 0 when no Silo
    ''' device is connected, otherwise NONE_DEVICE_ID.
    ''' </summary>
    Dim m_intActiveSilo As Integer
    Protected m_enumActiveSilo As ActiveFeedBin
    Protected m_objScaleLayout As ScaleLayout
    Private IsWeb As Boolean

    Sub New()
        MyBase.New()
        m_intTableCommandID = 128
        _ShowColumnsHeader = False
        ' One record's byte size, later multiplied by the silo count to size the whole table.
        m_intRecordSize = sizeof(m_objSiloData)
        IsWeb = False
    End Sub
    ''' <summary>
    ''' Default indexed property on silo number; an absent key throws KeyNotFoundException. The
    ''' setter changes only the weight, keeping DeviceID and SiloChannel.
    ''' </summary>
    Default Public Property Silo_Weight(ByVal SiloID As Integer) As Single
        Get
            Silo_Weight = m_listObjSiloData(SiloID).SiloWeight
        End Get
        Set(ByVal value As Single)
            m_objSiloData = m_listObjSiloData(SiloID)
            m_listObjSiloData.Remove(SiloID)
            m_objSiloData.SiloWeight = value
            m_listObjSiloData.Add(SiloID, m_objSiloData)
        End Set
    End Property

    ''' <summary>
    ''' Both setter branches build the same group-17 IO_Temp id from value - 1, so an enum value of
    ''' 3 gives device number 2; they differ only in how None is stored. The getter treats both 0
    ''' and NONE_DEVICE_ID as None.
    ''' </summary>
    Public Property ActiveFeedBin() As ActiveFeedBin
        Get
            If m_intActiveSilo = 0 OrElse m_intActiveSilo = m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                Return ActiveFeedBin.None
            End If
            Return CType(m_objDevicesGroupsManager.DeviceNumber(m_intActiveSilo), ActiveFeedBin)
        End Get
        Set(ByVal value As ActiveFeedBin)
            Dim objDeviceID As DeviceID
            If (Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.IO_TYPE_IO)) Then
                If value = ActiveFeedBin.None Then
                    m_intActiveSilo = 0
                Else
                    objDeviceID.DeviceNumber = value - 1
                    objDeviceID.GroupID = 17
                    objDeviceID.IOType = DeviceIOType.IO_Temp
                    m_intActiveSilo = objDeviceID.DeviceID
                End If
            Else
                If value = ActiveFeedBin.None Then
                    m_intActiveSilo = m_objDevicesGroupsManager.NONE_DEVICE_ID
                Else
                    objDeviceID.DeviceNumber = value - 1
                    objDeviceID.GroupID = 17
                    objDeviceID.IOType = DeviceIOType.IO_Temp
                    m_intActiveSilo = objDeviceID.DeviceID
                End If
            End If
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' PrepareMDT reads IsSiloDefined from this reference, so it stays Nothing until this
        ' method has run.
        m_objScaleLayout = CreateObjectReference(GetType(ScaleLayout).Name, True, True)

        ' Choices are built only when the layout defines no silos; otherwise PrepareMDT drops the
        ' active-silo row.
        If m_objScaleLayout.IsSiloDefined = False Then
            m_strListActiveFeeder.AddRange({"LangKey_Both",
                                            SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String) From {"$PP_FeedBin", "1"}),
                                            SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String) From {"$PP_FeedBin", "2"})})

            ' Index 0 maps to device id 0, the same value m_intActiveSilo holds for "none" while
            ' disconnected, so choosing the first entry clears the active silo.
            m_intListActiveFeeder.AddRange({0, m_objDevicesGroupsManager.ToDeviceID("Silo", 1, DeviceIOType.IO_Temp), m_objDevicesGroupsManager.ToDeviceID("Silo", 2, DeviceIOType.IO_Temp)})

            If (m_intNumberOfSilos > 2) Then
                ' Appends ids for silos 3 to N so that list index k is always silo k.
                For num As Short = 3 To m_intNumberOfSilos
                    m_intListActiveFeeder.Add(m_objDevicesGroupsManager.ToDeviceID("Silo", num, DeviceIOType.IO_Temp))
                Next

                ' With more than two silos the first entry's caption becomes "ALL" instead of
                ' "Both".
                m_strListActiveFeeder(0) = "LangKey_ALL"
                m_strListActiveFeeder.AddRange({SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String) From {"$PP_FeedBin", "3"}),
                                                SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String) From {"$PP_FeedBin", "4"})})

                ' Captions for bins 5 to 8 are added only when AdvanceFeed is set.
                If AdvanceFeed Then
                    m_strListActiveFeeder.AddRange({SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String) From {"$PP_FeedBin", "5"}),
                                                    SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String) From {"$PP_FeedBin", "6"})})
                    m_strListActiveFeeder.AddRange({SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String) From {"$PP_FeedBin", "7"}),
                                                    SetLanguageKey("LangKey_ParametersOnly_2", New List(Of String) From {"$PP_FeedBin", "8"})})
                End If
            End If
        End If

        ' Records for every silo followed by the active-silo integer; for example 4 silos give 4 ×
        ' record size + 4 bytes.
        m_intTotalTableDataSize = m_intRecordSize * m_intNumberOfSilos + Utilities.sizeof(m_intActiveSilo) 'm_intActiveSilo of Integer (4 bytes)
    End Sub

    ''' <summary>
    ''' Stores the web flag, then shows or removes the active-silo combobox and expands the template
    ''' into one row per silo. Any exception gives False.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional ByVal _isWeb As Boolean = False) As Boolean
        Try
            IsWeb = _isWeb
            If Not m_objScaleLayout.IsSiloDefined Then
                AddComboboxToMDTRow("Sys_NewFeedInventory_Active_Silo", m_strListActiveFeeder)
            Else
                RemoveRowMDTByFieldName("Sys_NewFeedInventory_Active_Silo")
            End If
            PrepareMDT = AddTemplateRowsToMDT(m_intNumberOfSilos, "Template")
        Catch ex As Exception
            PrepareMDT = False
        End Try

    End Function

    ''' <summary>
    ''' One index is handed to every conversion call in turn, so the buffer is read as each silo's
    ''' DeviceID, SiloChannel and SiloWeight in silo order, with the active silo last.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim index As Short = 1
        m_listObjSiloData.Clear()
        For num As Short = 1 To m_intNumberOfSilos
            ' Resets the scratch record so no field carries over from the previous silo.
            m_objSiloData = Nothing
            Utilities.ElementConverterA(conv_buf, m_objSiloData.DeviceID, DataDirection.Rx, index)
            Utilities.ElementConverterA(conv_buf, m_objSiloData.SiloChannel, DataDirection.Rx, index)
            Utilities.ElementConverterA(conv_buf, m_objSiloData.SiloWeight, DataDirection.Rx, index)
            m_listObjSiloData.Add(num, m_objSiloData)
        Next
        Utilities.ElementConverterA(conv_buf, m_intActiveSilo, DataDirection.Rx, index)
    End Sub

    ''' <summary>
    ''' Writes in exactly the order CopyDataForReceive reads, and needs keys 1 to N already present,
    ''' as left by a receive.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim intByteIndex As Short = 1
        For i As Short = 0 To m_intNumberOfSilos - 1
            m_objSiloData = m_listObjSiloData.Item(i + 1)
            Utilities.ElementConverterA(conv_buf, m_objSiloData.DeviceID, DataDirection.Tx, intByteIndex)
            Utilities.ElementConverterA(conv_buf, m_objSiloData.SiloChannel, DataDirection.Tx, intByteIndex)
            Utilities.ElementConverterA(conv_buf, m_objSiloData.SiloWeight, DataDirection.Tx, intByteIndex)
        Next
        Utilities.ElementConverterA(conv_buf, m_intActiveSilo, DataDirection.Tx, intByteIndex)
    End Sub

    ''' <summary>
    ''' Column 0 holds the field name and column 1 the value. One extra row is added for the active
    ''' silo when no Silo device is connected as IO.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = m_intNumberOfSilos
        If (Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.IO_TYPE_IO)) Then
            m_intTableTotalRows = m_intNumberOfSilos + 1
        End If
    End Sub

    ''' <summary>
    ''' Grid row i shows silo i + 1. When the loop ends, intSiloNumber equals the silo count, so the
    ''' active-silo row lands right after the last weight; with 4 silos that is row 4.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim intSiloNumber As Integer
        For intSiloNumber = 0 To m_intNumberOfSilos - 1
            dg_table(intSiloNumber, 0) = "Sys_NewFeedInventory_SiloTemplate" + (intSiloNumber + 1).ToString
            ' "{0:0}" rounds the displayed weight to a whole number.
            dg_table(intSiloNumber, 1) = String.Format("{0:0}", WeightToViewNoFormat(m_listObjSiloData(intSiloNumber + 1).SiloWeight))
        Next

        If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.IO_TYPE_IO) Then
            dg_table(intSiloNumber, 0) = "Sys_NewFeedInventory_Active_Silo" + (intSiloNumber + 1).ToString
            Dim intActiveSilo As Short
            ' Zero is shown as 0; any other id is shown as its device number.
            If m_intActiveSilo = 0 Then
                intActiveSilo = m_intActiveSilo
            Else
                intActiveSilo = m_objDevicesGroupsManager.DeviceNumber(m_intActiveSilo)
            End If

            dg_table(intSiloNumber, 1) = intActiveSilo
        End If

        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Column 1 of each silo row is converted with WeightToTransmit and stored as that silo's
    ''' weight. The active-silo cell is read as a byte index into m_intListActiveFeeder, so it must
    ''' fall within that list.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim fltWeight As Single
        Dim intSiloNumber As Integer
        For intSiloNumber = 0 To m_intNumberOfSilos - 1
            fltWeight = WeightToTransmit(dg_table(intSiloNumber, 1))
            m_objSiloData = m_listObjSiloData(intSiloNumber + 1)
            m_listObjSiloData.Remove(intSiloNumber + 1)
            m_objSiloData.SiloWeight = fltWeight
            m_listObjSiloData.Add(intSiloNumber + 1, m_objSiloData)
        Next
        If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.IO_TYPE_IO) Then
            m_intActiveSilo = m_intListActiveFeeder(CByte(dg_table(intSiloNumber, 1)))
        End If
    End Sub

    ''' <summary>
    ''' Same result as UpdateStruct, but cells are found by field name rather than by row position.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        Dim fltWeight As Single
        For intSiloNumber As Integer = 0 To m_intNumberOfSilos - 1
            Dim strSiloDescriptionField As String = "Sys_NewFeedInventory_SiloTemplate_1"
            ' Drops the trailing "1" so the silo number can be appended; silo 3 gives
            ' "Sys_NewFeedInventory_SiloTemplate_3".
            strSiloDescriptionField = strSiloDescriptionField.Remove(strSiloDescriptionField.Length - 1, 1)
            strSiloDescriptionField += (intSiloNumber + 1).ToString

            fltWeight = WeightToTransmit(GetValueFromGridByName(dg_table, strSiloDescriptionField, 0, 0, Nothing))

            m_objSiloData = m_listObjSiloData(intSiloNumber + 1)
            m_listObjSiloData.Remove(intSiloNumber + 1)
            m_objSiloData.SiloWeight = fltWeight
            m_listObjSiloData.Add(intSiloNumber + 1, m_objSiloData)
        Next
        If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.IO_TYPE_IO) Then
            m_intActiveSilo = m_intListActiveFeeder(CByte(GetValueFromGridByName(dg_table, "Sys_NewFeedInventory_Active_Silo", 0, 0, Nothing)))
        End If
    End Sub
    ''' <summary>
    ''' Only silo weight rows get a limit: 99999 in kilograms, otherwise 220257. All other rows
    ''' return 0 for both bounds.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' Compares only the text before the first "." of the row's field name.
        Dim strFirstField As String = CStr(dt_table.Rows(row_num)(0)).Split(".")(0)

        If strFirstField = "Sys_NewFeedInventory_SiloTemplate_1".ToString OrElse strFirstField = "Sys_NewFeedInventory_SiloTemplate_2".ToString OrElse strFirstField = "Sys_NewFeedInventory_SiloTemplate_3".ToString OrElse strFirstField = "Sys_NewFeedInventory_SiloTemplate_4".ToString OrElse
                strFirstField = "Sys_NewFeedInventory_SiloTemplate_5".ToString OrElse strFirstField = "Sys_NewFeedInventory_SiloTemplate_6".ToString OrElse strFirstField = "Sys_NewFeedInventory_SiloTemplate_7".ToString OrElse strFirstField = "Sys_NewFeedInventory_SiloTemplate_8".ToString OrElse strFirstField = "Sys_NewFeedInventory_SiloTemplate" Then
            If weight_unit = WeightUnits.KG Then
                m_objNumricMinMaxValue.MaxValue = 99999

            Else
                m_objNumricMinMaxValue.MaxValue = 220257
            End If
        End If

        Return m_objNumricMinMaxValue
    End Function
    ''' <summary>
    ''' Accepts every value as valid. It writes the value into help_array, when present, and into a
    ''' copy of the pre-change table.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        'row_num - is selected row index
        'col_num - is selected col index
        'TableDataBeforeChange - is the datatable before changes
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy() 'dont forget to use copy.
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.VALID_VALUE
        m_objCheckValidationResult.ErrorMsg = ""
        If CType(help_array, Object(,)) IsNot Nothing Then
            CType(help_array, Object(,))(row_num, col_num) = value
        End If

        m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(col_num) = value
        Return m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' Minimum is 0. The maximum is 220257 for PlatinumDosPro and 99999 otherwise, converted to
    ''' display units by WeightToView.
    ''' </summary>
    Private Function GetSiloBoundaries() As NumricMinMaxValueObject
        Dim SiloBoundaries As New NumricMinMaxValueObject

        'in case Silo weight represent as Weight
        'define Min value  = 0 
        SiloBoundaries.MinValue = 0
        If m_enumPlatinumType = Device_Type_Enum.PlatinumDosPro Then
            SiloBoundaries.MaxValue = WeightToView(220257, False)
        Else
            SiloBoundaries.MaxValue = WeightToView(99999, False)
        End If

        Return SiloBoundaries
    End Function
    ''' <summary>
    ''' Adds weights in silo order 1 to N, so a caller can match position to silo.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        For intCount As Integer = 0 To m_intNumberOfSilos - 1
            VariablesList.Add(m_listObjSiloData(intCount + 1).SiloWeight)
        Next
    End Sub

    ''' <summary>
    ''' Finds the first metadata row whose FieldName contains templateName and clones it once per
    ''' device. Each clone gets a "_n" field suffix, a "||n" caption and a row index, and is
    ''' inserted after the template; the template row is then removed.
    ''' </summary>
    Protected Function AddTemplateRowsToMDT(ByVal numberOfDevices As Integer, ByVal templateName As String, Optional ByVal headerIndexes As List(Of Integer) = Nothing) As Boolean
        ' FirstOrDefault returns Nothing when no row matches; the next line then throws outside
        ' the loop's Try, and PrepareMDT turns that into False.
        Dim templateRow = MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", templateName)).FirstOrDefault
        Dim startCols = CInt(templateRow.Item("FromCol"))
        Dim templateRowIndex = MetadataTable.Rows.IndexOf(templateRow)
        Dim endCols = CInt(templateRow.Item("ToCol"))
        Dim prefixes = templateRow.Item("FieldName").ToString.Split("_")(0)
        Dim inc As Integer = 0

        For num = 0 To numberOfDevices - 1
            Try
                Dim currentRow As DataRow
                increase(startCols)
                currentRow = MetadataTable.NewRow
                currentRow.ItemArray = CType(templateRow.ItemArray.Clone, Object())
                currentRow.Item("FieldName") = String.Concat(templateRow.Item("FieldName"), "_" + CStr(num + 1))
                currentRow.Item("CaptionText") = String.Concat(templateRow.Item("CaptionText"), "||", num + 1)
                ' FromRow and ToRow start at the template's own index, so the first clone takes
                ' the template's place once it is removed.
                currentRow.Item("FromRow") = templateRowIndex + num
                currentRow.Item("ToRow") = templateRowIndex + num
                MetadataTable.Rows.InsertAt(currentRow, templateRowIndex + 1 + increase(inc))

            Catch ex As Exception 'enable to add template input row
                ' On a failure the error is logged and False returned. Clones already inserted
                ' stay, and the template row is not removed.
                WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
                Return False
            End Try
        Next
        ' Removed only after every clone is in place, since each clone copies its values from this
        ' row.
        MetadataTable.Rows.Remove(templateRow)
        Return True
    End Function
End Class
