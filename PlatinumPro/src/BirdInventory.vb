' Keeps a bird inventory table with male, female and total rows covering birds placed, mortality,
' culled and moved, plus a remaining bird count. Stored totals live in bird_inv, where index 0 is
' male, 1 is female and 2 is combined. Values typed into the grid go to com_bird_inv, which has
' male and female slots only. CopyData moves twelve values to or from conv_buf in a fixed order,
' ConvertDataFromStructureToDataTable fills the grid from bird_inv, CheckValidation recomputes
' totals and counts on each edit, and UpdateStruct reads the edited grid back. InitializeTable
' must run first, because it allocates every array the other methods index.
Imports DalnoMex


Public Class BirdInventory
    Inherits cPlatinumProTable


#Region "Class Variables"
    ''' <summary>
    ''' Holds the stored totals in three slots per array: male, female and combined, matching
    ''' ROW_MALE, ROW_FEMALE and ROW_TOTAL.
    ''' </summary>
    Private bird_inv As BirdInventory_Struct
    ''' <summary>
    ''' Holds the male and female values read from the grid by UpdateStruct; it has no combined
    ''' slot.
    ''' </summary>
    Private com_bird_inv As ComBirdInv_Struct
    Private cEmptyTable As SolnoLio.cTable
    ''' <summary>
    ''' Returns the combined mortality narrowed to Int16, so a total above 32767 raises
    ''' OverflowException; it throws NullReferenceException if InitializeTable has not yet allocated
    ''' the arrays.
    ''' </summary>
    Public ReadOnly Property TotalMortality As Int16
        Get
            Return bird_inv.Total_Mortality(2)
        End Get
    End Property

    ''' <summary>
    ''' Returns the combined placed count, which UpdateStruct sets as the sum of the male and female
    ''' placed values.
    ''' </summary>
    Public ReadOnly Property InitialChicks As Integer
        Get
            Return bird_inv.Initial_Chicks(2)
        End Get
    End Property
#End Region
#Region "Consts"
    ''' <summary>
    ''' Grid column indexes 1 to 8; column 0 holds the row labels written in
    ''' ConvertDataFromStructureToDataTable, which gives the nine columns set in SetRowsAndColsNum.
    ''' </summary>
    Private COLMN_BIRDS_PLACED As Byte = 1
    Private COLMN_MORTALITY_UPDATE As Byte = 2
    Private COLMN_MORTALITY_TOTAL As Byte = 3
    Private COLMN_CULLED_UPDATE As Byte = 4
    Private COLMN_CULLED_TOTAL As Byte = 5
    Private COLMN_MOVED_UPDATE As Byte = 6
    Private COLMN_MOVED_TOTAL As Byte = 7
    Private COLMN_BIRDS_COUNT As Byte = 8

    ''' <summary>
    ''' Grid row indexes that double as indexes into the bird_inv arrays, so grid row 2 reads
    ''' bird_inv slot 2.
    ''' </summary>
    Private ROW_MALE As Byte = 0
    Private ROW_FEMALE As Byte = 1
    Private ROW_TOTAL As Byte = 2

    ''' <summary>
    ''' GetMinMaxValue uses this as both the lower and upper bound by default, so columns it does
    ''' not list accept only 0.
    ''' </summary>
    Private Const UPDATE_DEFAULT_NUM As Integer = 0
#End Region
    Public Sub New()
        MyBase.New
        m_intTableCommandID = 12
        _ShowColumnsHeader = True
    End Sub


    ''' <summary>
    ''' Runs the base setup, then allocates all eight arrays; until this runs the arrays are Nothing
    ''' and every other method that indexes them throws.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        bird_inv.Initialize()
        com_bird_inv.Initialize()
        ' When CreateObjectReference returns Nothing, TableCmd is left unset and no error is
        ' raised.
        cEmptyTable = CreateObjectReference("cEmptyTable", False, True)
        If cEmptyTable IsNot Nothing Then
            cEmptyTable.TableCmd = 117
        End If
    End Sub


    ''' <summary>
    ''' Twelve values pass through conv_buf in the same fixed order in both directions: mortality,
    ''' culled, moved and placed, each as male, female, then combined; reordering either branch
    ''' shifts every later field.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim length As Integer = 1
        ' When writing out, the male and female slots carry the pending update and placed values
        ' from com_bird_inv, while the third slot of each group carries the combined total from
        ' bird_inv.
        If data_direction = DataDirection.FromClassToBuffer Then
            Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Mortality(0), data_direction, length) 'mor. 1
            Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Mortality(1), data_direction, length) 'mor. 2
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Mortality(2), data_direction, length) 'mor. 3

            Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Culled(0), data_direction, length) 'cul. 1
            Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Culled(1), data_direction, length) 'cul. 2
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Culled(2), data_direction, length) 'cul. 3

            Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Moved(0), data_direction, length) 'moved. 1
            Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Moved(1), data_direction, length) 'moved. 2
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Moved(2), data_direction, length) 'moved. 3
            Utilities.ElementConverterA(conv_buf, com_bird_inv.Initial_Chicks(0), data_direction, length) 'init. 1
            Utilities.ElementConverterA(conv_buf, com_bird_inv.Initial_Chicks(1), data_direction, length) 'init. 2
            Utilities.ElementConverterA(conv_buf, bird_inv.Initial_Chicks(2), data_direction, length) 'init. 3
        Else
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Mortality(0), data_direction, length) 'mor. 1
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Mortality(1), data_direction, length) 'mor. 2
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Mortality(2), data_direction, length) 'mor. 3
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Culled(0), data_direction, length) 'cul. 1
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Culled(1), data_direction, length) 'cul. 2
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Culled(2), data_direction, length) 'cul. 3
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Moved(0), data_direction, length) 'moved. 1
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Moved(1), data_direction, length) 'moved. 2
            Utilities.ElementConverterA(conv_buf, bird_inv.Total_Moved(2), data_direction, length) 'moved. 3
            Utilities.ElementConverterA(conv_buf, bird_inv.Initial_Chicks(0), data_direction, length) 'init. 1
            Utilities.ElementConverterA(conv_buf, bird_inv.Initial_Chicks(1), data_direction, length) 'init. 2
            Utilities.ElementConverterA(conv_buf, bird_inv.Initial_Chicks(2), data_direction, length) 'init. 3
        End If
    End Sub


    ''' <summary>
    ''' Marks grid rows 0 to TotalRows-2 as data and the last row as the total. With 3 rows this
    ''' gives rows 0 to 1 and row 2. It relies on SetRowsAndColsNum having set m_intTableTotalRows,
    ''' and any exception makes it return False.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            CleanSecondaryMDTTable()
            AddRowToSecondaryMDTTable(0, m_intTableTotalRows - 2, String.Empty, String.Empty, "Data", "", "", "", False)
            AddRowToSecondaryMDTTable(m_intTableTotalRows - 1, m_intTableTotalRows - 1, String.Empty, String.Empty, "Total", "", "", "", False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Nine columns (the label column plus eight data columns) and three rows (male, female,
    ''' total).
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 9
        m_intTableTotalRows = 3
    End Sub


    ''' <summary>
    ''' Fills the grid from bird_inv with every update column set to 0, so each edit session starts
    ''' from the stored totals.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Try
            dg_table.AddData("LangKey_Male;icon-male", 0, 0)
            dg_table.AddData("LangKey_Female;icon-female", 1, 0)
            dg_table.AddData("LangKey_Total", 2, 0)

            dg_table.Item(ROW_MALE, COLMN_BIRDS_PLACED, -1) = bird_inv.Initial_Chicks(0)
            dg_table.Item(ROW_FEMALE, COLMN_BIRDS_PLACED, -1) = bird_inv.Initial_Chicks(1)
            dg_table.Item(ROW_TOTAL, COLMN_BIRDS_PLACED, -1) = bird_inv.Initial_Chicks(2)

            dg_table.Item(ROW_MALE, COLMN_MORTALITY_UPDATE, -1) = 0
            dg_table.Item(ROW_FEMALE, COLMN_MORTALITY_UPDATE, -1) = 0
            dg_table.Item(ROW_TOTAL, COLMN_MORTALITY_UPDATE, -1) = 0

            dg_table.Item(ROW_MALE, COLMN_MORTALITY_TOTAL, -1) = bird_inv.Total_Mortality(0)
            dg_table.Item(ROW_FEMALE, COLMN_MORTALITY_TOTAL, -1) = bird_inv.Total_Mortality(1)
            dg_table.Item(ROW_TOTAL, COLMN_MORTALITY_TOTAL, -1) = bird_inv.Total_Mortality(2)

            dg_table.Item(ROW_MALE, COLMN_CULLED_UPDATE, -1) = 0
            dg_table.Item(ROW_FEMALE, COLMN_CULLED_UPDATE, -1) = 0
            dg_table.Item(ROW_TOTAL, COLMN_CULLED_UPDATE, -1) = 0

            dg_table.Item(ROW_MALE, COLMN_CULLED_TOTAL, -1) = bird_inv.Total_Culled(0)
            dg_table.Item(ROW_FEMALE, COLMN_CULLED_TOTAL, -1) = bird_inv.Total_Culled(1)
            dg_table.Item(ROW_TOTAL, COLMN_CULLED_TOTAL, -1) = bird_inv.Total_Culled(2)

            dg_table.Item(ROW_MALE, COLMN_MOVED_UPDATE, -1) = 0
            dg_table.Item(ROW_FEMALE, COLMN_MOVED_UPDATE, -1) = 0
            dg_table.Item(ROW_TOTAL, COLMN_MOVED_UPDATE, -1) = 0

            dg_table.Item(ROW_MALE, COLMN_MOVED_TOTAL, -1) = bird_inv.Total_Moved(0)
            dg_table.Item(ROW_FEMALE, COLMN_MOVED_TOTAL, -1) = bird_inv.Total_Moved(1)
            dg_table.Item(ROW_TOTAL, COLMN_MOVED_TOTAL, -1) = bird_inv.Total_Moved(2)

            ' Remaining birds equal placed minus moved, culled and dead; for example 100 placed, 3
            ' moved, 2 culled and 5 dead gives 90.
            dg_table.Item(ROW_MALE, COLMN_BIRDS_COUNT, -1) = bird_inv.Initial_Chicks(0) - bird_inv.Total_Moved(0) - bird_inv.Total_Culled(0) - bird_inv.Total_Mortality(0)
            dg_table.Item(ROW_FEMALE, COLMN_BIRDS_COUNT, -1) = bird_inv.Initial_Chicks(1) - bird_inv.Total_Moved(1) - bird_inv.Total_Culled(1) - bird_inv.Total_Mortality(1)
            dg_table.Item(ROW_TOTAL, COLMN_BIRDS_COUNT, -1) = bird_inv.Initial_Chicks(2) - bird_inv.Total_Moved(2) - bird_inv.Total_Culled(2) - bird_inv.Total_Mortality(2)
            ' Runs only after every cell is filled, so it receives the finished table;
            ' CheckValidation later reads help_array to restore a cell after invalid input.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' The exception is logged and not rethrown, so the grid can be left partly filled.
            Utilities.WriteErrorToFile("BirdInventory", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Copies the male and female grid values into com_bird_inv, then rebuilds the combined slots
    ''' of bird_inv from them.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' With three rows this loop covers rows 0 and 1 only; the total row in the grid is
            ' never read, and columns are looked up by name rather than by the COLMN_ indexes.
            For row As Integer = 0 To m_intTableTotalRows - 2
                com_bird_inv.Add_Mortality(row) = CInt(dg_table.Item(row, "bird_inventory_deadbirds_update", -1))
                com_bird_inv.Add_Culled(row) = CInt(dg_table.Item(row, "bird_inventory_culledbirds_update", -1))
                com_bird_inv.Add_Moved(row) = CInt(dg_table.Item(row, "bird_inventory_birdsmoved_update", -1))
                com_bird_inv.Initial_Chicks(row) = CInt(dg_table.Item(row, "bird_inventory_birds_placed", -1))
            Next
            ' The combined total adds both updates to both stored totals; for example, male 5+2
            ' and female 4+1 gives 12. The male and female slots of bird_inv are left unchanged
            ' here.
            bird_inv.Total_Mortality(2) = com_bird_inv.Add_Mortality(0) + bird_inv.Total_Mortality(0) + com_bird_inv.Add_Mortality(1) + bird_inv.Total_Mortality(1)
            bird_inv.Total_Culled(2) = com_bird_inv.Add_Culled(0) + bird_inv.Total_Culled(0) + com_bird_inv.Add_Culled(1) + bird_inv.Total_Culled(1)
            bird_inv.Total_Moved(2) = com_bird_inv.Add_Moved(0) + bird_inv.Total_Moved(0) + com_bird_inv.Add_Moved(1) + bird_inv.Total_Moved(1)
            ' Only the combined placed count goes into bird_inv; the male and female placed values
            ' stay in com_bird_inv, and CopyData sends them as the first two placed elements.
            bird_inv.Initial_Chicks(2) = com_bird_inv.Initial_Chicks(0) + com_bird_inv.Initial_Chicks(1)
        Catch ex As Exception
            Utilities.WriteErrorToFile("BirdInventory", "UpdateStruct", m_intControllerID, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Returns one shared object for every call, so a caller that keeps it sees its bounds change
    ''' on the next call.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = UPDATE_DEFAULT_NUM
        m_objNumricMinMaxValue.MinValue = UPDATE_DEFAULT_NUM
        m_objNumricMinMaxValue.Message = ""

        ' Cases 1, 2, 4 and 6 are literal column numbers. They follow COLMN_BIRDS_PLACED,
        ' COLMN_MORTALITY_UPDATE, COLMN_CULLED_UPDATE and COLMN_MOVED_UPDATE only while those
        ' fields keep their values. Every other column keeps the 0 to 0 range set above.
        Select Case col_num
            Case 1, 2, 4, 6
                Select Case row_num
                    ' Rows 0 to 2 of the listed columns accept -999 to 9999, which allows negative
                    ' corrections to the update columns.
                    Case 0, 1, 2
                        m_objNumricMinMaxValue.MaxValue = 9999
                        m_objNumricMinMaxValue.MinValue = -999

                    Case 3
                        m_objNumricMinMaxValue.MaxValue = 99999
                        m_objNumricMinMaxValue.MinValue = 0

                End Select
        End Select
        Return m_objNumricMinMaxValue
    End Function


    ''' <summary>
    ''' Works on a copy of the table as it was before the edit. It writes the new value and then
    ''' recomputes the column total, the matching total column and every bird count, so the caller
    ''' receives the whole set of derived changes.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""

        Dim ret_value As Integer
        ' Invalid input puts back the value from help_array and returns at once, without
        ' recomputing any other cell.
        If (CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        Else
            ret_value = CInt(value)
        End If

        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = ret_value


        ' The total row of the edited column is always male plus female, so if the total row
        ' itself was edited, the value just written there is replaced.
        m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(col_num) = CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(col_num)) + CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(col_num))
        Select Case col_num
            ' A change to birds placed needs no total column update; only the bird counts below
            ' change.
            Case COLMN_BIRDS_PLACED

            Case COLMN_MORTALITY_UPDATE
                ' The total column shows the stored total plus the typed update; for example,
                ' stored male mortality 5 and update 3 shows 8, and a female total of 4 makes the
                ' total row 12.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(COLMN_MORTALITY_TOTAL) = ret_value + bird_inv.Total_Mortality(row_num)
                m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(COLMN_MORTALITY_TOTAL) = CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_MORTALITY_TOTAL)) + CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_MORTALITY_TOTAL))
            Case COLMN_CULLED_UPDATE
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(COLMN_CULLED_TOTAL) = ret_value + bird_inv.Total_Culled(row_num)
                m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(COLMN_CULLED_TOTAL) = CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_CULLED_TOTAL)) + CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_CULLED_TOTAL))

            Case COLMN_MOVED_UPDATE
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(COLMN_MOVED_TOTAL) = ret_value + bird_inv.Total_Moved(row_num)
                m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(COLMN_MOVED_TOTAL) = CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_MOVED_TOTAL)) + CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_MOVED_TOTAL))

        End Select

        ' Each sex's count is placed minus the sum of its mortality, culled and moved totals, all
        ' read from the copy so that the values just recomputed are used.
        m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_BIRDS_COUNT) = CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_BIRDS_PLACED)) - (CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_MORTALITY_TOTAL)) + CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_CULLED_TOTAL)) + CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_MOVED_TOTAL)))
        m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_BIRDS_COUNT) = CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_BIRDS_PLACED)) - (CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_MORTALITY_TOTAL)) + CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_CULLED_TOTAL)) + CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_MOVED_TOTAL)))
        ' The total count is male plus female rather than computed from the total row, which keeps
        ' it consistent with the two rows above.
        m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(COLMN_BIRDS_COUNT) = CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_BIRDS_COUNT)) + CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_BIRDS_COUNT))

        Return m_objCheckValidationResult
    End Function


#Region "Structures"
    ''' <summary>
    ''' Declares the arrays without allocating them; Initialize gives each one three slots, indexes
    ''' 0 to 2.
    ''' </summary>
    Public Structure BirdInventory_Struct
        Public Total_Mortality() As Integer
        Public Total_Culled() As Integer
        Public Total_Moved() As Integer
        Public Initial_Chicks() As Integer

        Public Sub Initialize()
            ReDim Total_Mortality(2)
            ReDim Total_Culled(2)
            ReDim Total_Moved(2)
            ReDim Initial_Chicks(2)
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize gives each array two slots, male and female, because UpdateStruct computes the
    ''' combined values into bird_inv instead.
    ''' </summary>
    Public Structure ComBirdInv_Struct
        Public Add_Mortality() As Integer
        Public Add_Culled() As Integer
        Public Add_Moved() As Integer
        Public Initial_Chicks() As Integer

        Public Sub Initialize()
            ReDim Add_Mortality(1)
            ReDim Add_Culled(1)
            ReDim Add_Moved(1)
            ReDim Initial_Chicks(1)
        End Sub
    End Structure
#End Region


End Class
