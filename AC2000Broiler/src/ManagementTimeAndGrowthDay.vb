' Shows the clock and the growth day together in a two-row grid for command 16 and stores nothing
' itself. InitializeTable creates ACGrowthDay and ACTimeTable, and all grid edits, exposed values
' and transmission go through them. ReadData reads nothing and returns True.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class ManagementTimeAndGrowthDay
    Inherits cEmptyTable

    Dim m_objGrowthDayTable As ACGrowthDay
    Dim m_objTimeTable As ACTimeTable
    Dim m_strTime As String

    ReadOnly Property Time() As String
        Get
            Return m_objTimeTable.FotmatedTime
        End Get
    End Property

    ReadOnly Property GetGrowthDay() As Integer
        Get
            Return m_objGrowthDayTable.GrowthDay
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objGrowthDayTable = CreateObjectReference("ACGrowthDay", True, True)
        m_objTimeTable = CreateObjectReference("ACTimeTable", True, True)
    End Sub

    Public Sub New()
        m_intTableCommandID = 16
        enable_send_to = True
    End Sub

    Public Overrides Function ReadData(Primary As Byte, offset As UInt16) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Copies each child's fields into its buffer, then sends it. Both tables are always attempted:
    ''' the growth day at the given offset and the time at offset 0. Failure texts are joined and
    ''' logged once, and the result is True only when neither send failed.
    ''' </summary>
    Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean
        Dim res As Boolean
        Dim error_msg As String = ""

        m_objGrowthDayTable.CopyData(DataDirection.enDataToTable)
        res = m_objGrowthDayTable.TransmitData(Primery, offset)
        If res = False Then error_msg = "Failed to transmit Growth day"

        m_objTimeTable.CopyData(DataDirection.enDataToTable)
        res = m_objTimeTable.TransmitData(Primery, 0)
        If res = False Then error_msg = error_msg & " Failed to transmit time table"

        ' error_msg is non-empty when either table failed, and carries the text of each failure.
        If error_msg <> "" Then WriteErrorToFile("ManagementTimeAndGrowth", "TransmitData", 0, 0, error_msg)

        Return error_msg = ""
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        dg_table(0, 1) = m_objTimeTable.FotmatedTime
        dg_table(1, 1) = m_objGrowthDayTable.GrowthDay
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' The FromTimeToNum result goes through Time, which stores it as a Single or an Int16
    ''' depending on the time table's version. The formatted time in row 0 changes only at that
    ''' table's next CopyData.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_objTimeTable.Time = FromTimeToNum(dg_table(0, 1))
        m_objGrowthDayTable.GrowthDay = CUShort(dg_table(1, 1))
    End Sub

    Public Overrides Sub UpdateVariables(ByRef VariablesList As System.Collections.Generic.List(Of Object))
        VariablesList.Add(m_objGrowthDayTable.GrowthDay)
    End Sub

End Class
