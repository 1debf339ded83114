' Takes female and male mortality counts for the current growth day and sends them to the
' controller as two single-value update commands. MortalityManagement reads the female daily total
' from its own history and the male one from a MaleMortalityHistory. It takes the update objects
' from the related objects or creates them, and puts grid edits into their DataToUpdate.
' BirdsDataUpdate packs that one Short after a leading byte, and its two subclasses differ only in
' command ID.
Imports DalnoMex
Imports SolnoLio
Public Class MortalityManagement
    Inherits NewHistoryMortality
    Protected m_intMortality As Short
    Protected m_intCulled As Short
    ''' <summary>
    ''' Moved here so one object only will be used by 4 objects
    ''' </summary>
    Private m_objMaleMortalityUpdate As MaleMortalityUpdate
    Private m_objFemaleMortalityUpdate As FemaleMortalityUpdate
    Private m_objMaleMortality As MaleMortalityHistory

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Related objects are matched by runtime type name, and any update object not found is
        ' created below.
        For CurrentObjectIndex As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(CurrentObjectIndex).GetType.Name
                Case "MaleMortalityHistory"
                    m_objMaleMortality = _RelatedObjects(CurrentObjectIndex)
                Case "MaleMortalityUpdate"
                    m_objMaleMortalityUpdate = _RelatedObjects(CurrentObjectIndex)
                Case "FemaleMortalityUpdate"
                    m_objFemaleMortalityUpdate = _RelatedObjects(CurrentObjectIndex)
            End Select
        Next

        If m_objMaleMortalityUpdate Is Nothing Then
            m_objMaleMortalityUpdate = MyBase.CreateObjectReference("MaleMortalityUpdate", True)
        End If
        If m_objFemaleMortalityUpdate Is Nothing Then
            m_objFemaleMortalityUpdate = MyBase.CreateObjectReference("FemaleMortalityUpdate", True)
        End If

        ' The male history points at the growth-day record and this table at the record before it;
        ' record size 10 and day 5 give 50 and 40.
        m_intCurrentPCIndex = m_intRecordSize * m_intGrowthDay
        m_objMaleMortality.PCTableIndex = m_intCurrentPCIndex
        m_intCurrentPCIndex -= m_intRecordSize

    End Sub
#Region "Overrided Methods"
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 4
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLang As DalnoMex.Lang)
        dg_table(0, 0) = "Female_Mortality"
        dg_table(1, 0) = "Daily_Female"
        dg_table(2, 0) = "Male_Mortality"
        dg_table(3, 0) = "Daily_Male"

        ' Column 2 holds 0 on the mortality rows and 1 on the daily rows.
        dg_table(0, 2) = 0
        dg_table(1, 2) = 1
        dg_table(2, 2) = 0
        dg_table(3, 2) = 1

        dg_table(0, 1) = 0
        ' Daily rows show the accumulated figure for the growth day, from this table's own history
        ' for females and from the male history for males.
        dg_table(1, 1) = Me(m_intGrowthDay).DatAccumulate
        dg_table(2, 1) = 0
        dg_table(3, 1) = m_objMaleMortality(m_intGrowthDay).DatAccumulate

        MyBase.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Only the daily rows are sent. CType throws if a cell is not numeric or falls outside the
        ' Short range.
        m_objFemaleMortalityUpdate.DataToUpdate = CType(dg_table(1, 1, ), Short)
        m_objMaleMortalityUpdate.DataToUpdate = CType(dg_table(3, 1, ), Short)
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        Dim CommandSuccess As Boolean = False
        m_objMaleMortalityUpdate.CopyData(DataDirection.Write)
        m_objFemaleMortalityUpdate.CopyData(DataDirection.Write)

        ' Both are sent to m_intControllerID at offset 0 whatever Primery and offset are. The
        ' female send runs whatever the male one returns, and the result is True only if both
        ' returned True.
        CommandSuccess = m_objMaleMortalityUpdate.TransmitData(m_intControllerID, 0)
        CommandSuccess = m_objFemaleMortalityUpdate.TransmitData(m_intControllerID, 0) And CommandSuccess

        Return CommandSuccess

    End Function

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim male_value As Object = 0
        Dim female_value As Object = 0
        ' Edits go to a copy of the pre-edit table, so the caller gets the proposed grid without
        ' its own table changing.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OK
        m_objCheckValidationResult.ErrorMsg = ""
        If CheckDefaultValidation(value) Then
            Return m_objCheckValidationResult
        End If

        Select Case row_num
            Case 0, 2
                help_array(row_num, col_num) = value
                ' An entry on row 0 or 2 is added to the stored figure of the row below. With 12
                ' stored for the daily row and 3 entered, that row becomes 15. Edits on other rows
                ' return the copy unchanged.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num) = Val(help_array(row_num + 1, col_num)) + Val(value)
        End Select
        Return m_objCheckValidationResult
    End Function


#End Region

End Class
Public Class FemaleMortalityUpdate
    Inherits BirdsDataUpdate
    Public Sub New()
        MyBase.m_intTableCommandID = 66
    End Sub
End Class
Public Class MaleMortalityUpdate
    Inherits BirdsDataUpdate
    Public Sub New()
        MyBase.m_intTableCommandID = 67
    End Sub
End Class
Public Class BirdsDataUpdate
    Inherits cAC2000Table
    Public Sub New()
        MyBase.New()
        DataToUpdate = 0
        ' Reads are off by default, so CopyData with Read keeps the DataToUpdate set from the
        ' grid.
        CanRead = False
    End Sub
    Public Property DataToUpdate() As Short
    Public Property CanRead() As Boolean
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If (data_direction = DataDirection.Read And Not CanRead) Then
            Return
        End If
        ' Offset 1 leaves the first buffer byte alone and places the Short after it.
        Dim offset As Integer = 1
        DalnoMex.Utilities.ElementConverter(MyBase.conv_buf, Me.DataToUpdate, data_direction, offset, MyBase.IsBigEndian)
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        ' The offset argument is ignored, and 0 is always passed.
        Return MyBase.TransmitData(Primery, 0)
    End Function

End Class
