' Keeps a feed inventory table of up to 100 day records, each a date and a set of per-silo
' weights, and fills those records from an edited grid before they are sent. InitializeTable sizes
' every record by controller type and memory version, sets the column count from the silo group,
' and prepares the down grid. CheckValidation screens each cell edit, restores rejected values
' from help_array, and keeps the total row in step by adding each accepted change to it.
' UpdateStruct then copies dated grid rows into the record array, so InitializeTable must run
' first to give every record its silo array.
Imports DalnoMex

Public Class FeedInventoryBase
    Inherits cPlatinumProTable
    'Create the base class for Platinum and PlatinumPro
    Protected ARRAY_SIZE As Integer = 100  'Set  array (item + 1) to bigger than 95
    Protected Structure FeedInventory_Struct
        Dim D_Date As Int16
        Dim Feed_Silo() As Single

        Sub New(ByVal NumOFSilos As Integer)
            ' ReDim with n gives n + 1 elements, 0 to n, so New(7) yields 8 silo weights.
            ReDim Feed_Silo(NumOFSilos)
        End Sub
    End Structure
    ''' <summary>
    ''' The array is sized from ARRAY_SIZE when the object is built, giving 100 slots numbered 0 to
    ''' 99; changing ARRAY_SIZE afterwards does not resize it.
    ''' </summary>
    Protected m_objArrayFeedInv(ARRAY_SIZE - 1) As FeedInventory_Struct
    ''' <summary>
    ''' CheckValidation writes this into the date cell when a weight is accepted on a row whose date
    ''' cell holds EMPTY_CELL.
    ''' </summary>
    Protected curr_date As Date = Nothing
    Protected m_objWeekOfFlock As ControllerDate
    Protected m_enumActiveFeedBin As ActiveFeedBin = ActiveFeedBin.RNBL_FEEDBIN_NUM_DEFAULT
    Protected m_boolUpdateDownGrid As Boolean = True
    ''' <summary>
    ''' Row that receives the running total; CheckValidation adds the difference of each accepted
    ''' weight to it.
    ''' </summary>
    Protected m_intTotalFeedRowIdx As Int32 = 0
    ''' <summary>
    ''' Set to 4 or 8 in InitializeTable; it sets the record width and the silo columns given a
    ''' maximum in CheckValidation.
    ''' </summary>
    Protected m_intMaxSilosComm As Int32 = 0
    ''' <summary>
    ''' Marks an undated grid row; UpdateStruct skips rows whose date cell holds this text.
    ''' </summary>
    Private Const EMPTY_CELL As String = "-   -"

    Public Sub New()
        MyBase.New()
        Me.m_intTableCommandID = Table.TableCmd.CMD_FEED_INV
        Me._ShowColumnsHeader = True
        ' 99 rows covers the 0 to 97 day rows read in UpdateStruct plus one row after them.
        Me.m_intTableTotalRows = 99
        Me.m_objDtForDownGrid = New DataTable()
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Me.m_objWeekOfFlock = Me.CreateObjectReference("ControllerDate", True, True)
        ' Grid silo columns come from the device group, not from m_intMaxSilosComm.
        Me.m_intNumberOfSilos = Me.m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.None)
        ' Memory version below 22 gives 4 silo weights per record, otherwise 8.
        If MyBase.MemoryVersion < 22 Then
            Me.m_intMaxSilosComm = 4
        Else
            Me.m_intMaxSilosComm = 8
        End If

        Select Case Me.m_enumPlatinumType
            ' These two controller types get Feed_Silo(1), so two weights per record.
            Case ControllerType.PlatinumCompact, ControllerType.Platinum10
                For i = 0 To Me.ARRAY_SIZE - 1
                    Me.m_objArrayFeedInv(i) = New FeedInventory_Struct(1)
                Next
            Case Else
                For i = 0 To Me.ARRAY_SIZE - 1
                    ' With m_intMaxSilosComm at 8 this is ReDim to 7, giving 8 weights.
                    Me.m_objArrayFeedInv(i) = New FeedInventory_Struct(Me.m_intMaxSilosComm - 1)
                Next
        End Select
        Me.rows_to_display = 8
        ' One date column plus one column per silo, e.g. 6 silos gives 7 columns.
        Me.m_intTableTotalColumns = Me.m_intNumberOfSilos + 1
        ' Measured after every slot is built, so slot 1 has the same size as all the others.
        Me.m_intRecordSize = Utilities.sizeof(Me.m_objArrayFeedInv(1))
        'init the downgrid
        For i = 1 To Me.m_intTableTotalColumns
            Me.m_objDtForDownGrid.Columns.Add()
        Next
        Me.m_objDtForDownGrid.Rows.Add()

        ' A second down-grid row is added only when no silo in the group is connected.
        If Not Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.None) Then
            Me.m_objDtForDownGrid.Rows.Add()
        End If

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            Dim i As Integer
            ' Rows 0 to 97 hold the days; FeedInventoryNew shows its totals in row 98, which is
            ' no record.
            For i = 0 To 97
                Dim date1 As Date = Nothing
                ' Rows still showing EMPTY_CELL are skipped, so their slots keep whatever they
                ' held before.
                If dg_table(i, 0) <> EMPTY_CELL Then
                    date1 = DateTime.Parse(dg_table(i, 0)).Date
                    ' Grid row i lands in slot i + 1, so rows 0 to 97 fill slots 1 to 98 and
                    ' slot 0 is never written here. ARRAY_SIZE must stay above 98.
                    Me.m_objArrayFeedInv(i + 2 - 1).D_Date = Utilities.Convert_Date_To_Unsign(date1)   'From day
                    ' On version 3.01 and up the DOS-format date replaces the unsigned form just
                    ' written.
                    If Me.m_boolPlatinumVersion301AndUp Then
                        Me.m_objArrayFeedInv(i + 2 - 1).D_Date = Utilities.Convert_Date_To_DOS(date1)
                    End If
                    For j As Int32 = 1 To Me.m_intNumberOfSilos
                        ' Grid column j fills silo index j - 1, so column 1 is silo 0.
                        Dim temp_data As Single = Me.WeightToTransmit(dg_table(i, j))
                        Me.m_objArrayFeedInv(i + 2 - 1).Feed_Silo(j - 1) = temp_data
                    Next
                End If
            Next
        Catch ex As Exception
            ' Any failure is logged and AbortTransmit is set so the caller can stop sending.
            Utilities.WriteErrorToFile(Me.GetType.Name, "UpdateStruct", 0, 0, ex.Message)
            AbortTransmit = True
        End Try
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim max_val As Object = 0, min_val As Object = 0
        ' Work starts on a copy of the pre-edit table; each rejection writes the old value from
        ' help_array back into this copy.
        Me.m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        Me.m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.RNBL_CHECKVALID_NO_ERROR
        Me.m_objCheckValidationResult.ErrorMsg = ""

        Dim EmptyValidationcode As CheckValidErrorCodes = MyBase.CheckDefaultValidation(value)
        If EmptyValidationcode <> CheckValidErrorCodes.RNBL_CHECKVALID_NO_ERROR Then
            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = DirectCast(Me.help_array, Object(,))(row_num, col_num)
            Return Me.m_objCheckValidationResult
        End If
        Try

            If value = String.Empty Then
                Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = DirectCast(Me.help_array, Object(,))(row_num, col_num)
                Return Me.m_objCheckValidationResult
            End If

            ' Any decimal point is rejected, so "12.5" reverts and only whole weights pass.
            If InStr(1, value, ".") <> 0 Then
                Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = DirectCast(Me.help_array, Object(,))(row_num, col_num)
                Return Me.m_objCheckValidationResult
            End If
            If (col_num <> 0) Then
                ' Weight columns must pass both CheckMinus and IsNumeric before the range check.
                If (Not Utilities.CheckMinus(value) Or Not IsNumeric(value)) Then
                    Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = DirectCast(Me.help_array, Object(,))(row_num, col_num)
                    Return Me.m_objCheckValidationResult
                End If
            End If
            Select Case col_num
                ' The 99999 limit applies only to columns 1 through m_intMaxSilosComm; min_val
                ' stays 0.
                Case 1 To Me.m_intMaxSilosComm
                    max_val = 99999
                    Me.m_objNumricMinMaxValue.MinValue = 0
            End Select
            If col_num <> 0 Then
                If Utilities.CheckMinMaxValue(value, min_val, max_val) Then
                    Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                    ' Old 200 and new 350 give a difference of 150, so a total of 1000 becomes
                    ' 1150.
                    Dim diff As Object = value - TableDataBeforeChange.Rows(row_num)(col_num)
                    Me.m_objCheckValidationResult.CheckValidationChanges.Rows(Me.m_intTotalFeedRowIdx)(col_num) = (CInt(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(Me.m_intTotalFeedRowIdx)(col_num)) + diff).ToString()
                    If Me.help_array IsNot Nothing Then
                        DirectCast(Me.help_array, Object(,))(row_num, col_num) = Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
                    End If
                    If Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0) = EMPTY_CELL Then
                        Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0) = Me.curr_date
                    End If
                Else
                    Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = DirectCast(Me.help_array, Object(,))(row_num, col_num)
                End If
            Else
                ' Column 0 holds the date; a value that cannot be parsed throws, and the empty
                ' Catch returns the result unchanged from this point.
                Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0) = Date.Parse(value)
            End If
        Catch ex As Exception

        End Try
        ' The same shared result object is returned on every call, so callers should read it
        ' before the next validation.
        Return Me.m_objCheckValidationResult

    End Function

    ''' <summary>
    ''' Does nothing here; derived classes override it to refresh the down grid.
    ''' </summary>
    Public Overridable Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)

    End Sub

End Class
