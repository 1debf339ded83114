' Keeps a yes/no fail-save flag for each alarm type and moves it between a list and column 1 of a
' grid. UpdateStruct rebuilds the list from the grid text, and ConvertDataFromStructureToDataTable
' writes the list back as integers by row. The list must be filled before converting to the grid,
' because conversion reads it by each alarm's position.
Imports DalnoMex
Imports SolnoLio

Public Class FailSave
    Inherits cPlatinumProTable

    Private m_listenumAlarmsTypeFailSaveState As New List(Of YES_NO)
    Private m_enumFailSaveState As YES_NO

    Sub New()
        m_intTableCommandID = 145
        Me.enable_send_to = True
        Me._ShowColumnsHeader = True
    End Sub

    Private Enum AlarmsTypeForFailSave As Integer
        HighTemeprature
        LowTemeprature
        LowStaticPressure
        HighStaticPressure
        AvarageTemperatureFail
        ''0 -  fail save to this alarm is not active
        ''1 -  fail save to this alarm is active

        AUX

        TotalAlarmsForSaveFail
    End Enum
    ''' <summary>
    ''' Initialize columns and rows.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 6
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' TotalAlarmsForSaveFail is 6 (HighTemeprature 0 through AUX 5), so rows 0 to 5 are
        ' written, matching the 6 rows set in SetRowsAndColsNum.
        For counter As Integer = 0 To AlarmsTypeForFailSave.TotalAlarmsForSaveFail - 1
            dg_table.AddData(CInt(m_listenumAlarmsTypeFailSaveState(counter)), counter, 1)
        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Dim counter As Integer

        ' Clearing first keeps exactly one entry per alarm, in enum order.
        m_listenumAlarmsTypeFailSaveState.Clear()

        For counter = 0 To AlarmsTypeForFailSave.TotalAlarmsForSaveFail - 1
            m_enumFailSaveState = YES_NO.Nop
            ' Any text other than "0" or "1", such as "2", leaves the state as Nop.
            If dg_table(counter, 1) = "0" Then
                m_enumFailSaveState = YES_NO.No_optional
            ElseIf dg_table(counter, 1) = "1" Then
                m_enumFailSaveState = YES_NO.Yes
            End If

            m_listenumAlarmsTypeFailSaveState.Add(m_enumFailSaveState)
        Next
    End Sub

End Class
