' Shows a three-row grid that combines the controller clock, the growth day and the day within the
' feed cycle, each backed by its own table object. InitializeTable must run before any other
' member, since every method dereferences the table references it sets. Edits flow from the grid
' into those tables through UpdateStruct. TransmitData then pushes the growth-day, time and
' day-cycle tables in turn and gathers any failures into one logged message, while ReadData only
' reports success. The feed-cycle table is consulted only for the upper bound of the cycle-day
' row.
Imports AC2000_Broiler
Imports DalnoMex
Imports SolnoLio

Public Class ManagementTimeAndGrowthDay
    Inherits cAC2000Table


    Private m_objGrowthDayTable As ACGrowthDay
    Private m_objTimeTable As ACTimeTable
    Private m_objDayCycle As DayCycle

    ''' <summary>
    ''' Used only for its CycleDay, which caps the cycle-day row in GetMinMaxValue; this class does
    ''' not transmit it.
    ''' </summary>
    Private m_objFeedCycle As FeedCycle

    Public Sub New()
        Me.m_intTableCommandID = 16
        Me.enable_send_to = True
    End Sub

    Public ReadOnly Property Time As String
        Get
            ' Throws NullReferenceException if read before InitializeTable has set the time table.
            Return m_objTimeTable.FotmatedTime
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' DirectCast throws InvalidCastException if the returned object is not of the expected
        ' table type.
        m_objGrowthDayTable = DirectCast(CreateObjectReference("ACGrowthDay", True, True), ACGrowthDay)
        m_objTimeTable = DirectCast(CreateObjectReference("ACTimeTable", True, True), ACTimeTable)
        m_objDayCycle = DirectCast(CreateObjectReference("DayCycle", True, True), DayCycle)
        m_objFeedCycle = DirectCast(CreateObjectReference("FeedCycle", True, True), FeedCycle)


    End Sub


    Public Overrides Function ReadData(Primary As Byte, offset As UShort) As Boolean


        ' All read are done during transmit since the 
        ' related table belong to a group (global definition)

        Return True

    End Function


    Public Overrides Function TransmitData(Primery As Byte, offset As UShort) As Boolean
        Dim blnTransmitRes As Boolean
        Dim strError As String = ""

        ' Each table copies its edited values into its struct before transmitting, and a failure
        ' does not stop the later tables from being sent.
        m_objGrowthDayTable.CopyData(DataDirection.FromTableToStruct)
        blnTransmitRes = m_objGrowthDayTable.TransmitData(Primery, offset)
        If Not blnTransmitRes Then
            strError = "Failed to transmit Growth day"
        End If
        m_objTimeTable.CopyData(DataDirection.FromTableToStruct)
        ' Only the growth-day table receives the caller's offset; the time and day-cycle tables
        ' are always sent from offset 0.
        blnTransmitRes = m_objTimeTable.TransmitData(Primery, 0)

        If Not blnTransmitRes Then
            strError = strError & " Failed to transmit time table"
        End If


        m_objDayCycle.CopyData(DataDirection.FromTableToStruct)
        blnTransmitRes = m_objDayCycle.TransmitData(Primery, 0)

        If Not blnTransmitRes Then
            strError = strError & " Failed to transmit  Day Cycle table"
        End If

        ' Success is judged from the accumulated message, not the last result. For example, if
        ' growth day fails and the other two succeed, this returns False and logs "Failed to
        ' transmit Growth day".
        blnTransmitRes = (strError = "")
        If Not blnTransmitRes Then
            Utilities.WriteErrorToFile("ManagementTimeAndGrowth", "TransmitData", 0, 0, strError)
        End If

        Return blnTransmitRes

    End Function

#Region "Table functions"

    Public Overrides Sub SetRowsAndColsNum()

        ' Column 1 holds the values, and rows 0 to 2 are time, growth day and cycle day, matching
        ' the indexes used in the conversion methods.
        m_intTableTotalColumns = 2

        m_intTableTotalRows = 3


    End Sub

    ' Update DataGridView from data that comes from the board for square table  
    ' Convey the data to the screen 

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)

        dg_table(0, 1, -1) = m_objTimeTable.FotmatedTime

        dg_table(1, 1, -1) = m_objGrowthDayTable.GrowthDay

        dg_table(2, 1, -1) = m_objDayCycle.Day_Of_Cycle

        MyBase.UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Reads the same cells in the same order as ConvertDataFromStructureToDataTable; the time
        ' text is turned into a number before it is stored.
        m_objTimeTable.Time = Utilities.FromTimeToNum(CStr(dg_table(0, 1, -1)))
        ' The conversion goes through UShort, so a negative entry throws OverflowException; the
        ' accepted range of 1 to 499 fits in Short.
        m_objGrowthDayTable.GrowthDay = CShort(CUShort(dg_table(1, 1, -1)))
        ' CByte throws OverflowException for values outside 0 to 255.
        m_objDayCycle.Day_Of_Cycle = CByte(dg_table(2, 1, -1))

    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject

        ' Row 0 (the time) and any unmatched row keep these 0-to-0 defaults.
        m_objNumricMinMaxValue.MaxValue = CStr(0)
        m_objNumricMinMaxValue.MinValue = CStr(0)
        m_objNumricMinMaxValue.Message = ""

        Select Case row_num

            Case 1
                m_objNumricMinMaxValue.MinValue = CStr(1)
                ' Table version 1 allows growth days 1 to 499, one below MAX_DAY; other versions
                ' stop at 360.
                If (Table_Version = 1) Then
                    m_objNumricMinMaxValue.MaxValue = CStr(499)
                Else
                    m_objNumricMinMaxValue.MaxValue = CStr(360)

                End If

            Case 2
                m_objNumricMinMaxValue.MinValue = CStr(1)
                ' The cycle day cannot exceed the feed-cycle length; for example, a CycleDay of 7
                ' allows 1 to 7.
                m_objNumricMinMaxValue.MaxValue = CStr(m_objFeedCycle.CycleDay)


        End Select
        Return Me.m_objNumricMinMaxValue

    End Function

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult

        Me.m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        Me.m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        Me.m_objCheckValidationResult.ErrorMsg = ""

        ' The result of CheckDefaultValidation is not stored here; on failure, the caller gets the
        ' untouched copy of the previous table.
        If Not CheckDefaultValidation(value) = CheckValidErrorCodes.NoError Then
            Return Me.m_objCheckValidationResult
        End If

        ' The value is written only into the copy; the live table is left unchanged.
        Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value


        Return Me.m_objCheckValidationResult

    End Function

#End Region

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Only the growth day is added to the list; time and cycle day are not.
        VariablesList.Add(m_objGrowthDayTable.GrowthDay)

    End Sub

End Class
