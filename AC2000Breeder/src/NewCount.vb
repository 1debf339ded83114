' Holds bird counts for display and editing: initial male and female counts, mortality, and the
' current counts derived from them, packed for the controller. PoultryCount shows initial and
' current counts per sex, built from the InitiatePoultry block and two mortality histories.
' BirdsInventory shows placed birds, daily mortality, total mortality and remaining birds with a
' total row, and sends the initial counts plus both mortality updates. Both classes create their
' helper objects in InitializeTable, so it must run before converting, updating or transmitting.
' DayCycle packs a single day-of-cycle byte.
Imports DalnoMex
Imports SolnoLio

Public Class PoultryCount
    Inherits NewHistoryMortality

    Private m_objInitiatePoultry As InitiatePoultry

    Public Overrides Property PCTableIndex() As Long
        Get
            Return MyBase.PCTableIndex
        End Get
        Set(value As Long)
            ' Any assigned index is discarded and the base index is set to 0 instead, whatever
            ' callers pass.
            MyBase.PCTableIndex = 0
        End Set
    End Property

    Public ReadOnly Property InitiateFemalePoultry() As Integer
        Get
            Return m_objInitiatePoultry.InitFemalePoultry
        End Get
    End Property
    Public ReadOnly Property InitMalePoultry() As Integer
        Get
            Return m_objInitiatePoultry.InitMalePoultry
        End Get
    End Property
    Public Sub New()
        m_listStrColumnsCaptionsKeys = New List(Of String)(New String() {"Initial Female", "Current Female",
                                                                          "Initial Male", "Current Male"})
        m_intNofRecordsInBlockSizeInBytes = 4
        m_intCurrentPCIndex = 0
        m_intStartColumnIndexForConvertDataForUpload = 1
        m_intStartRowIndexForConvertDataForUpload = 0
        m_boolConvertDataForUpload = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objInitiatePoultry = CreateObjectReference("InitiatePoultry", True, True)
        ' Replaces the related object set up by the base with the male mortality history, whose
        ' SumData gives the male current count.
        m_ObjRelaytedData = CreateObjectReference("MaleMortalityHistory", True, True)

    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        dg_table(0, 1) = m_objInitiatePoultry.InitFemalePoultry
        ' The current count is the initial count minus the summed mortality; for example, 5000
        ' placed females with SumData 120 show 4880. Row 0 (female) uses this object's own
        ' history, and row 1 (male) uses the related history.
        dg_table(0, 2) = m_objInitiatePoultry.InitFemalePoultry - Me.SumData
        dg_table(1, 1) = m_objInitiatePoultry.InitMalePoultry
        dg_table(1, 2) = m_objInitiatePoultry.InitMalePoultry - m_ObjRelaytedData.SumData
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Only version 1 tables are written back. For any other Table_Version the grid edits are
        ' dropped without error.
        If Table_Version = 1 Then UpdateStructVer1(dg_table)
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        ' Only column 1, the initial counts, is stored. Column 2 is derived and recomputed on the
        ' next conversion.
        m_objInitiatePoultry.InitFemalePoultry = dg_table(0, 1)
        m_objInitiatePoultry.InitMalePoultry = dg_table(1, 1)
    End Sub

    Public Overrides Function TransmitData(Primery As Byte, offset As UShort) As Boolean
        m_objInitiatePoultry.CopyData(DataDirection.WriteToBuffer)
        ' Sends with the caller's Primery but always with offset 0.
        Return m_objInitiatePoultry.TransmitData(Primery, 0)
    End Function
End Class

Public Class InitiatePoultry
    Inherits cEmptyTable
    Private m_InitiateMalePoultry As Integer
    Private m_InitiateFemalePoultry As Integer

    Public Sub New()
        m_intTableCommandID = 24
    End Sub
    Public Property InitMalePoultry() As Integer
        Get
            Return m_InitiateMalePoultry
        End Get
        Set(value As Integer)
            m_InitiateMalePoultry = value
        End Set
    End Property
    Public Property InitFemalePoultry() As Integer
        Get
            Return m_InitiateFemalePoultry
        End Get
        Set(value As Integer)
            m_InitiateFemalePoultry = value
        End Set
    End Property

    Public overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The female count uses position 1 and the male count uses position
        ' 5. The same positions serve both directions.
        Utilities.ElementConverter(conv_buf, m_InitiateFemalePoultry, data_direction, 1, IsBigEndian)
        ' Positions 1 and 5 are four apart, the size of an Integer, so the two counts sit back to
        ' back.
        Utilities.ElementConverter(conv_buf, m_InitiateMalePoultry, data_direction, 5, IsBigEndian)
    End Sub
End Class

''' <summary>
''' Represent a class to update the inventory table 
''' and to present the male/female count
''' </summary>
''' <remarks></remarks>
Public Class BirdsInventory
    Inherits cTable
    ''' <summary>
    ''' Daily mortality cells are filled with this value on every conversion, so each grid load
    ''' starts with an empty entry.
    ''' </summary>
    Private Const UPDATE_DEFAULT_NUM As Integer = 0
    ''' <summary>
    ''' Column and row positions for conversion and validation; column 0 holds the row labels.
    ''' UpdateStruct finds its columns through metadata instead.
    ''' </summary>
    Private COLMN_BIRDS_PLACED As Byte = 1
    Private COLMN_MORTALITY_UPDATE As Byte = 2
    Private COLMN_MORTALITY_TOTAL As Byte = 3
    Private COLMN_BIRDS_COUNT As Byte = 4
    Private ROW_MALE As Byte = 0
    Private ROW_FEMALE As Byte = 1
    Private ROW_TOTAL As Byte = 2

    Protected m_objMaleMortalityUpdate As MaleMortalityUpdate
    Protected m_objFemaleMortalityUpdate As FemaleMortalityUpdate
    Protected m_objInitiatePoultry As InitiatePoultry

    Public ReadOnly Property TotalPlaced As Integer
        Get
            Return m_objInitiatePoultry.InitMalePoultry + m_objInitiatePoultry.InitFemalePoultry
        End Get

    End Property

    Public ReadOnly Property TotalMortality As Integer
        Get
            Return m_objMaleMortalityUpdate.DataToUpdate + m_objFemaleMortalityUpdate.DataToUpdate
        End Get
    End Property
    ''' <summary>
    ''' Represent the male count
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property MaleCount As Integer
        Get
            ' Remaining birds equal the initial count minus the mortality held in the update
            ' object; for example, 1000 males with 50 dead give 950.
            Return m_objInitiatePoultry.InitMalePoultry - m_objMaleMortalityUpdate.DataToUpdate
        End Get
    End Property
    ''' <summary>
    ''' Represent the female count
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property FemaleCount As Integer
        Get
            Return m_objInitiatePoultry.InitFemalePoultry - m_objFemaleMortalityUpdate.DataToUpdate
        End Get
    End Property

    Public Sub New()
        m_intTableCommandID = 13
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objMaleMortalityUpdate = CreateObjectReference("MaleMortalityUpdate", True, True)
        m_objFemaleMortalityUpdate = CreateObjectReference("FemaleMortalityUpdate", True, True)
        m_objInitiatePoultry = CreateObjectReference("InitiatePoultry", True, True)
        ' Marks both mortality updates readable, although this class's own ReadData reads nothing.
        m_objMaleMortalityUpdate.CanRead = True
        m_objFemaleMortalityUpdate.CanRead = True
    End Sub

    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            ' With 3 rows, rows 0 to 1 are described as Data and row 2 as Total. Any failure while
            ' adding rows returns False instead of throwing.
            AddRowToSecondaryMDTTable(0, m_intTableTotalRows - 2, String.Empty, String.Empty, "Data", "", "", "", False)
            AddRowToSecondaryMDTTable(m_intTableTotalRows - 1, m_intTableTotalRows - 1, String.Empty, String.Empty, "Total", "", "", "", False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Convert data from structure to datatable
    ''' </summary>
    ''' <param name="dg_table">datatable to convert </param>
    ''' <param name="SelectedLanguage"></param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        ' Column 0 gets label keys, with an icon name after the semicolon for the male and female
        ' rows.
        dg_table.AddData("LangKey_Male;icon-male", 0, 0)
        dg_table.AddData("LangKey_Female;icon-female", 1, 0)
        dg_table.AddData("LangKey_Total", 2, 0)

        dg_table(ROW_MALE, COLMN_BIRDS_PLACED) = m_objInitiatePoultry.InitMalePoultry
        dg_table(ROW_FEMALE, COLMN_BIRDS_PLACED) = m_objInitiatePoultry.InitFemalePoultry
        dg_table(ROW_TOTAL, COLMN_BIRDS_PLACED) = TotalPlaced

        dg_table(ROW_MALE, COLMN_MORTALITY_UPDATE) = UPDATE_DEFAULT_NUM
        dg_table(ROW_FEMALE, COLMN_MORTALITY_UPDATE) = UPDATE_DEFAULT_NUM
        dg_table(ROW_TOTAL, COLMN_MORTALITY_UPDATE) = UPDATE_DEFAULT_NUM

        dg_table(ROW_MALE, COLMN_MORTALITY_TOTAL) = m_objMaleMortalityUpdate.DataToUpdate
        dg_table(ROW_FEMALE, COLMN_MORTALITY_TOTAL) = m_objFemaleMortalityUpdate.DataToUpdate
        ' Total row values are sums of the male and female rows built from the same sources, so
        ' the total count equals TotalPlaced minus TotalMortality.
        dg_table(ROW_TOTAL, COLMN_MORTALITY_TOTAL) = TotalMortality

        dg_table(ROW_MALE, COLMN_BIRDS_COUNT) = MaleCount
        dg_table(ROW_FEMALE, COLMN_BIRDS_COUNT) = FemaleCount
        dg_table(ROW_TOTAL, COLMN_BIRDS_COUNT) = MaleCount + FemaleCount
        UpdateHelpArray(dg_table)

    End Sub


    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.Valid
        m_objCheckValidationResult.ErrorMsg = ""

        If CheckDefaultValidation(value) <> DalnoMex.CheckValidErrorCodes.Valid Then
            ' A value rejected by the default check is put back to the value kept in help_array.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

            Dim NewValue As Object = CInt(value)
        Select Case col_num
            Case COLMN_BIRDS_PLACED
                Select Case row_num
                    Case ROW_MALE
                        ' A new placed count shifts the remaining count by the difference. For
                        ' example, placed 1000 with count 950, changed to 1100, gives count 1050.
                        m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_BIRDS_COUNT) = CInt((m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_BIRDS_COUNT))) + (NewValue - CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_BIRDS_PLACED)))
                    Case ROW_FEMALE
                        m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_BIRDS_COUNT) = CInt((m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_BIRDS_COUNT))) + (NewValue - CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_BIRDS_PLACED)))
                End Select
                ' Writing the placed cell before summing makes the Total row include the new
                ' value. An entry typed into the Total row itself is overwritten by the male plus
                ' female sum.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(COLMN_BIRDS_PLACED) = NewValue
                m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(COLMN_BIRDS_PLACED) = CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_BIRDS_PLACED)) + CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_BIRDS_PLACED))
                m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(COLMN_BIRDS_COUNT) = CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_BIRDS_COUNT)) + CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_BIRDS_COUNT))
            Case COLMN_MORTALITY_UPDATE
                Select Case row_num
                    Case ROW_MALE
                        ' A daily mortality entry is added to the row's mortality total and
                        ' subtracted from its count. For example, total 50 and count 950 with
                        ' entry 5 become 55 and 945.
                        m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_MORTALITY_TOTAL) = CInt((m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_MORTALITY_TOTAL))) + NewValue
                        m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_BIRDS_COUNT) = CInt((m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_MALE).Item(COLMN_BIRDS_COUNT))) - NewValue
                    Case ROW_FEMALE
                        m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_MORTALITY_TOTAL) = CInt((m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_MORTALITY_TOTAL))) + NewValue
                        m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_BIRDS_COUNT) = CInt((m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_FEMALE).Item(COLMN_BIRDS_COUNT))) - NewValue
                End Select
                ' The Total row shows the entry just made and moves its totals by the same amount,
                ' so it stays equal to male plus female.
                m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(COLMN_MORTALITY_UPDATE) = NewValue
                m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(COLMN_MORTALITY_TOTAL) = CInt((m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(COLMN_MORTALITY_TOTAL))) + NewValue
                m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(COLMN_BIRDS_COUNT) = CInt((m_objCheckValidationResult.CheckValidationChanges.Rows(ROW_TOTAL).Item(COLMN_BIRDS_COUNT))) - NewValue
        End Select
        Return m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' Packs nothing itself; the data goes out through the InitiatePoultry and mortality update
    ''' objects in TransmitData.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Add 1 for total field
        m_intTableTotalColumns = 5
        ' The rows are male, female and total, matching ROW_MALE to ROW_TOTAL. The five columns
        ' are the label column plus the four COLMN_ columns.
        m_intTableTotalRows = 3
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Columns are found by field name in the metadata table, not by the COLMN_ constants, so
        ' these field names must exist there. The daily entry column, not the running total, is
        ' what becomes DataToUpdate.
        m_objInitiatePoultry.InitMalePoultry = dg_table(ROW_MALE, GetRowMDTByFieldName("bird_inventory_birds_placed")("FromCol"))
        m_objInitiatePoultry.InitFemalePoultry = dg_table(ROW_FEMALE, GetRowMDTByFieldName("bird_inventory_birds_placed")("FromCol"))
        m_objMaleMortalityUpdate.DataToUpdate = dg_table(ROW_MALE, GetRowMDTByFieldName("bird_inventory_deadbirds_daily")("FromCol"))
        m_objFemaleMortalityUpdate.DataToUpdate = dg_table(ROW_FEMALE, GetRowMDTByFieldName("bird_inventory_deadbirds_daily")("FromCol"))
    End Sub

    ''' <summary>
    ''' Sends the initial counts, then male mortality, then female mortality. The return is True
    ''' only if every send succeeded. An exception returns False after any sends already made.
    ''' </summary>
    Public Overrides Function TransmitData(Primery As Byte, offset As UShort) As Boolean
        Try
            Dim result As Boolean = False
            m_objInitiatePoultry.CopyData(DataDirection.WriteToBuffer)
            result = m_objInitiatePoultry.TransmitData(Primery, offset)
            m_objMaleMortalityUpdate.CopyData(DataDirection.WriteToBuffer)
            ' The send is placed before And so it always runs, even when an earlier send failed.
            result = m_objMaleMortalityUpdate.TransmitData(Primery, offset) And result
            m_objFemaleMortalityUpdate.CopyData(DataDirection.WriteToBuffer)
            result = m_objFemaleMortalityUpdate.TransmitData(Primery, offset) And result
            Return result
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Overrides Function ReadData(Primary As Byte, offset As UShort) As Boolean
        ' Returns True without reading, so the grid shows whatever the helper objects already
        ' hold.
        Return True
    End Function

End Class

''' <summary>
''' Only the day-of-cycle value is packed, at position 1, so set
''' m_intDayOfCycle before transmitting.
''' </summary>
Public Class DayCycle
    Inherits cAC2000Table

    ' This command is to update the bird ages (new cycle...)
    Private m_intDayOfCycle As Byte

    ''' <summary>
    ''' The Byte type limits the day to 0 to 255.
    ''' </summary>
    Public Property Day_Of_Cycle As Byte
        Get
            Return m_intDayOfCycle
        End Get
        Set(value As Byte)
            m_intDayOfCycle = value
        End Set
    End Property

    Public Sub New()
        m_intTableCommandID = 76
    End Sub

    ''' <summary>
    ''' Copy data from buffer to struc and vice versa
    ''' </summary>
    ''' <param name="data_direction"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The same position is used both for reading into m_intDayOfCycle and for writing from it.
        Utilities.ElementConverter(conv_buf, m_intDayOfCycle, data_direction, 1, IsBigEndian)
    End Sub


End Class
