' Feed inventory table that moves daily per-silo feed records, per-silo totals, an active-bin
' index and per-silo weight records between the controller buffer and an editable grid. CopyData
' runs the buffer conversion and then always refreshes the down grid's label and active-silo rows.
' CheckValidation accepts or reverts each cell edit and records its weight change in
' m_listTotalFeedInventorySilo, which CopyData later adds to the stored silo weights.
' ConvertDataFromStructureToDataTable fills the grid, with the down grid supplying the totals and
' active rows. InitializeTable must run first, because it sizes Total_Feed.
Imports DalnoMex

Public Class FeedInventoryNew
    Inherits FeedInventoryBase
    Private m_intActiveFeedBin As Integer
    Private m_objFeedInventorySetPoint As Sys_NewFeedInventory
    Protected Structure structFeedInventorySilo
        Dim DeviceID As Integer
        Dim SiloChannel As Short
        Dim SiloWeight As Single
    End Structure
    Private m_structFeedInventorySilo As structFeedInventorySilo
    ''' <summary>
    ''' Pending weight changes in the shown unit, keyed by zero-based silo index (grid column minus
    ''' 1). Repeated edits to one silo add up here until CopyData reads the silo records again and
    ''' clears the list.
    ''' </summary>
    Public m_listTotalFeedInventorySilo As New Dictionary(Of Integer, Single)
    ''' <summary>
    ''' Silo records keyed by the zero-based slot index that CopyData assigns, so the keys run 0 to
    ''' Total_Feed.Count - 1 with no gaps.
    ''' </summary>
    Private m_listObjSiloData As New Dictionary(Of Integer, structFeedInventorySilo)
    ''' <summary>
    ''' Its length sets how many totals and how many silo records CopyData converts.
    ''' </summary>
    Private Total_Feed As Single()
    ''' <summary>
    ''' Reset by CopyData and increased by one for each accepted weight edit.
    ''' </summary>
    Private totalCounter As Integer = 0

    Default Public Property Silo_Weight(ByVal SiloID As Integer) As Single
        Get
            Return m_listObjSiloData(SiloID).SiloWeight
        End Get
        Set(ByVal value As Single)
            ' The records are structures, so the dictionary returns a copy; the copy is changed
            ' and stored back under the same key. A missing SiloID throws KeyNotFoundException.
            m_structFeedInventorySilo = m_listObjSiloData(SiloID)
            m_listObjSiloData.Remove(SiloID)
            m_structFeedInventorySilo.SiloWeight = value
            m_listObjSiloData.Add(SiloID, m_structFeedInventorySilo)
        End Set
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case m_enumPlatinumType
            Case ControllerType.Vector, ControllerType.Nucleus
                ' ReDim with an upper bound of 1 gives two elements, indices 0 and 1.
                ReDim Total_Feed(1)
            Case Else
                ReDim Total_Feed(m_intMaxSilosComm - 1)
        End Select
        ' The set-point object is created only for memory versions below 15.
        If Me.MemoryVersion < 15 Then
            m_objFeedInventorySetPoint = CType(Me.CreateObjectReference("Sys_NewFeedInventory", True, False), Sys_NewFeedInventory)
        End If
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' With 100 rows, PrepareSecondaryMDT makes rows 0–97 data, row 98 the totals and row 99
        ' the active-silo row.
        m_intTableTotalRows = 100
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim i, j, x As Integer
        Dim temp_time As Integer = 1
        Try
            ' The order of these calls is the buffer layout. Each of the ARRAY_SIZE records
            ' converts its date and then its silo values. The totals and the active bin follow,
            ' and in one direction a DeviceID, SiloChannel and SiloWeight per slot. Reordering any
            ' of these steps misaligns every later field.
            For i = 0 To ARRAY_SIZE - 1
                Utilities.ElementConverterA(conv_buf, m_objArrayFeedInv(i).D_Date, data_direction, temp_time)
                For x = 0 To m_objArrayFeedInv(i).Feed_Silo.Length - 1
                    Utilities.ElementConverterA(conv_buf, m_objArrayFeedInv(i).Feed_Silo(x), data_direction, temp_time)
                Next
            Next
            For j = 0 To Total_Feed.Count - 1
                Utilities.ElementConverterA(conv_buf, Total_Feed(j), data_direction, temp_time)
            Next
            Utilities.ElementConverterA(conv_buf, m_intActiveFeedBin, data_direction, temp_time)
            If data_direction = DataDirection.FROM_TABLE_TO_BUFFER Then
                m_listTotalFeedInventorySilo.Clear()
                ' A fresh read of the silo records makes any earlier pending edits void, so the
                ' list and counter start again.
                totalCounter = 0
                For j = 0 To Total_Feed.Count - 1
                    m_structFeedInventorySilo = New structFeedInventorySilo
                    Utilities.ElementConverterA(conv_buf, m_structFeedInventorySilo.DeviceID, data_direction, temp_time)
                    Utilities.ElementConverterA(conv_buf, m_structFeedInventorySilo.SiloChannel, data_direction, temp_time)
                    Utilities.ElementConverterA(conv_buf, m_structFeedInventorySilo.SiloWeight, data_direction, temp_time)
                    ' The indexer adds a missing key or replaces an existing one, so repeated
                    ' reads never throw on duplicates.
                    m_listObjSiloData(j) = m_structFeedInventorySilo
                Next
            Else
                ' Each pending change, entered in the shown weight unit, is added to the weight of
                ' the record under its key. DeviceID and SiloChannel are kept.
                For Each item In m_listTotalFeedInventorySilo
                    m_structFeedInventorySilo = New structFeedInventorySilo
                    m_structFeedInventorySilo.DeviceID = m_listObjSiloData(item.Key).DeviceID
                    m_structFeedInventorySilo.SiloChannel = m_listObjSiloData(item.Key).SiloChannel
                    ' Worked case: stored weight 500 and a pending change of +20 give 500 plus
                    ' WeightToTransmit(20). The pending list is not cleared in this branch. A key
                    ' with no silo record throws here, and the catch below logs it and stops the
                    ' loop.
                    m_structFeedInventorySilo.SiloWeight = m_listObjSiloData(item.Key).SiloWeight + WeightToTransmit(item.Value)
                    m_listObjSiloData(item.Key) = m_structFeedInventorySilo
                Next
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed, so UpdateActiveFeedBin still runs after a failed
            ' conversion.
            Utilities.WriteErrorToFile("FeedInventoryNew", "CopyData", CByte(m_intControllerID), 0, ex.ToString)
        End Try
        ' This runs after every conversion so the down grid's rows match the active bin.
        UpdateActiveFeedBin()
    End Sub

#Region " Check Validation "

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim decTempValue As Object = 0
        Dim decMaxValue As Object = 0


        ' Every change is made on a copy of the pre-edit table. A rejected cell is put back from
        ' help_array, which holds the last accepted shown value.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        'check default validtion:
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""
        If MyBase.CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Try
            If value = "" Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult
            End If

            'general validation 
            If col_num <> 0 Then
                ' the column is string. it must contain only numbers
                If Not Utilities.CheckMinus(value) Or Not IsNumeric(value) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                End If
            End If

            'validation limits:
            Select Case col_num
                ' Only silo columns 1 to m_intMaxSilosComm get the 0–99999 range. Any other
                ' nonzero column keeps a maximum of 0, and 0 is also passed as the lower value.
                Case 1 To m_intMaxSilosComm
                    decMaxValue = 99999
                    m_objNumricMinMaxValue.MinValue = 0
            End Select

            'do general min-max switch
            If col_num <> 0 Then
                If Utilities.CheckMinMaxValue(value, decTempValue, decMaxValue) Then
                    Dim old_val As Object
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    ' old_val is the change in the cell, not its old value. For example, changing
                    ' 120 to 150 gives 30. This is late-bound arithmetic on the cell objects.
                    old_val = value - TableDataBeforeChange.Rows(row_num).Item(col_num)
                    If m_listTotalFeedInventorySilo.ContainsKey(col_num - 1) Then
                        ' Edits to the same silo add up. Changes of +30 and then -10 leave a
                        ' pending +20.
                        m_listTotalFeedInventorySilo(col_num - 1) += CSng(old_val)
                    Else
                        m_listTotalFeedInventorySilo.Add(col_num - 1, old_val)
                    End If
                    totalCounter += 1
                    ' The totals row takes the same change, after its cell is converted with CInt.
                    ' For example, a total of 1000 with a change of 30 becomes "1030".
                    m_objCheckValidationResult.CheckValidationChanges.Rows(m_intTotalFeedRowIdx).Item(col_num) = (CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(m_intTotalFeedRowIdx).Item(col_num)) + old_val).ToString
                    If help_array IsNot Nothing Then
                        ' Updating help_array makes this accepted value the one later rejections
                        ' revert to.
                        help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)
                    End If

                    ' A row still showing the empty-date placeholder gets the current date once a
                    ' weight is entered in it.
                    If m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0) = "-   -" Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0) = Me.curr_date
                    End If
                Else

                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)

                End If
            Else
                ' Column 0 is the date. If Date.Parse fails, the catch logs it, and the copy keeps
                ' the old date.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0) = Date.Parse(value)
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("FeedInventoryNew", "CheckValidation", CByte(m_intControllerID), 0, ex.ToString)
        End Try
        Return m_objCheckValidationResult

    End Function
#End Region

#Region " PRIMARY TABLE    MDT, Convertation "

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' The active-silo row exists only when the feed scale flag is off and no device in the
            ' "Silo" group is connected. ConvertDataFromStructureToDataTable, UpdateActiveFeedBin
            ' and PrepareSecondaryMDT test the same condition, so all four must stay in step.
            If (FeedScaleFlag Or Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo")) Then
                Me.RemoveRowMDTByContainerID("ActiveSilos")
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("FeedInventoryNew", "PrepareMDT", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim day, source_record_num, j As Integer
        Dim temp_value As Object
        Dim DateValue As Date = Nothing
        Dim decSeparator As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        Const TOTAL_FEED_COL_IDX As Integer = 0
        Try
            Try
                ' The year is 2000 plus yy. If the parts do not form a valid date, the exception
                ' is ignored and curr_date keeps its previous value.
                curr_date = New Date(2000 + m_objWeekOfFlock.yy, m_objWeekOfFlock.MM, m_objWeekOfFlock.dd)
            Catch ex As Exception

            End Try


            ' Starting at 2 means day d reads its weights from record d (source_record_num - 1).
            ' Days 1–99 therefore fill grid rows 0–98 from records 1–99, and record 0 is never
            ' shown.
            source_record_num = 2
            For day = 1 To 99
                ' Validity is tested with FromIntToDate, but the shown date comes from
                ' FromIntToDate_DosFormat.
                If IsValidDateValue(DateValue, day) Then
                    DateValue = Utilities.FromIntToDate_DosFormat(m_objArrayFeedInv(day).D_Date)
                    dg_table.Item((day - 1), 0) = Date.Parse(DateValue, Globalization.CultureInfo.CurrentCulture)
                Else
                    dg_table.AddData(Nothing, day - 1, 0)
                    ' This placeholder is the text CheckValidation replaces with curr_date.
                    dg_table.Item(CInt(day - 1), 0) = "-   -"
                End If

                For j = 1 To m_intNumberOfSilos
                    ' Stored weights are converted to the shown unit for silo columns 1 to
                    ' m_intNumberOfSilos.
                    temp_value = Me.WeightToView(m_objArrayFeedInv(source_record_num - 1).Feed_Silo(j - 1))
                    dg_table.Item(CInt(day - 1), j) = temp_value
                Next
                source_record_num = source_record_num + 1
            Next
            ' Row 0 of the down grid must hold the current silo weights before it is copied into
            ' the totals row below.
            Me.UpdateDownGrid(False)

            ' Row 98 of 100. CheckValidation adds each accepted change to this row.
            m_intTotalFeedRowIdx = (m_intTableTotalRows - 2)
            dg_table.AddData("LangKey_TotalFeed", (m_intTableTotalRows - 2), TOTAL_FEED_COL_IDX)

            If (Not FeedScaleFlag And Not Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo")) Then
                dg_table.AddData("LangKey_Active", (m_intTableTotalRows - 1), TOTAL_FEED_COL_IDX)
            End If

            For j = 1 To (m_intNumberOfSilos)
                dg_table.AddData(m_objDtForDownGrid.Rows(0).Item(j), (m_intTableTotalRows - 2), j)
                If (Not FeedScaleFlag And Not Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo")) Then
                    ' An empty active flag is shown as 0.
                    If IsDBNull(m_objDtForDownGrid.Rows(1).Item(j)) Then
                        dg_table.AddData(0, (m_intTableTotalRows - 1), j)
                    Else
                        dg_table.AddData(m_objDtForDownGrid.Rows(1).Item(j), (m_intTableTotalRows - 1), j)
                    End If

                End If
            Next

            ' Snapshots the shown values so CheckValidation can revert rejected edits.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Utilities.WriteErrorToFile("FeedInventoryNew", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), 0, ex.ToString)
        End Try

    End Sub
    Private Function IsValidDateValue(ByRef DateValue As Date, ByVal index As Integer) As Boolean
        ' A stored date of 0 marks an empty record and is rejected without decoding. A decoding
        ' failure is logged and also returns False.
        If m_objArrayFeedInv(index).D_Date = 0 Then Return False
        Try
            DateValue = Utilities.FromIntToDate(m_objArrayFeedInv(index).D_Date)
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("FeedInventoryNew", "IsValidDateValue", CByte(m_intControllerID), 0, ex.ToString())
            Return False
        End Try
    End Function

    Private Sub UpdateActiveFeedBin()

        ' Down-grid row 0 holds the totals and row 1, there only when no silo is connected, the
        ' active-silo flags.
        m_objDtForDownGrid.Rows(0).Item(0) = "LangKey_TotalFeed"

        If (Not FeedScaleFlag And Not Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo")) Then
            m_objDtForDownGrid.Rows(1).Item(0) = ""
        End If
        Dim DeviceNumber As Int16

        ' When a silo is selected, only the labels above are set and the flag and total cells are
        ' left as they are.
        If m_boolSiloSelected = False Then
            If m_intActiveFeedBin = 0 Then
                'if the value of the active silo = 0 then the default should display "1"
                For j = 1 To m_objDtForDownGrid.Columns.Count - 1
                    If (Not FeedScaleFlag And Not Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo")) Then
                        m_objDtForDownGrid.Rows(1).Item(j) = 1
                    ElseIf Not Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo") Then
                        m_objDtForDownGrid.Rows(1).Item(j) = 0
                    End If

                Next
                For j = 1 To m_objDtForDownGrid.Columns.Count - 1
                    ' The totals are reset to 0 here. UpdateDownGrid, called during
                    ' ConvertDataFromStructureToDataTable, writes the real weights into this row.
                    m_objDtForDownGrid.Rows(0).Item(j) = 0
                Next
            Else

                ' if no silo group exist then it appears on this line.
                If (Not FeedScaleFlag And Not Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo")) Then
                    For j = 1 To m_objDtForDownGrid.Columns.Count - 1
                        m_objDtForDownGrid.Rows(1).Item(j) = 0
                    Next
                    ' The active bin number is mapped to a down-grid column, and only that column
                    ' is flagged 1. For example, if the bin maps to device 3, column 3 is set to 1
                    ' and every other column to 0.
                    DeviceNumber = m_objDevicesGroupsManager.DeviceNumber(m_intActiveFeedBin)
                    m_objDtForDownGrid.Rows(1).Item(DeviceNumber) = 1
                End If

                For j = 1 To m_objDtForDownGrid.Columns.Count - 1
                    m_objDtForDownGrid.Rows(0).Item(j) = 0
                Next
            End If
        End If

    End Sub

#End Region
#Region " PRIMARY TABLE    Update "
    Public Sub New()
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
        For j = 1 To m_objDtForDownGrid.Columns.Count - 1
            ' Only columns with a stored silo record are updated. This relies on the keys running
            ' 0 to Count - 1, as CopyData stores them.
            If (j - 1) < m_listObjSiloData.Count Then
                ' Weights are rounded to whole numbers in the shown unit. For example, 1234.6
                ' becomes "1235".
                Dim TempStr As String = String.Format("{0:0}", WeightToViewNoFormat(Silo_Weight(j - 1)))
                ' A cell is written only when its text differs from the current one.
                If m_objDtForDownGrid.Rows(0).Item(j) <> TempStr Then
                    m_objDtForDownGrid.Rows(0).Item(j) = TempStr
                End If
            End If
        Next
    End Sub


#End Region
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            Me.CleanSecondaryMDTTable()

            ' With 100 rows this maps rows 0–97 to "Data", row 98 to "Totals" and, when no scale
            ' or silo device is present, row 99 to "ActiveSilos".
            Me.AddRowToSecondaryMDTTable(0, m_intTableTotalRows - 3, String.Empty, String.Empty, "Data", "", "", "", False)
            Me.AddRowToSecondaryMDTTable(m_intTableTotalRows - 2, m_intTableTotalRows - 2, String.Empty, String.Empty, "Totals", "", "", "", False)

            If (Not FeedScaleFlag And Not Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo")) Then
                Me.AddRowToSecondaryMDTTable(m_intTableTotalRows - 1, m_intTableTotalRows - 1, String.Empty, String.Empty, "ActiveSilos", "", "", "", False)
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("FeedInventoryNew", "PrepareSecondaryMDT", CByte(m_intControllerID), 0, ex.ToString)
            Return False
        End Try
    End Function

End Class
