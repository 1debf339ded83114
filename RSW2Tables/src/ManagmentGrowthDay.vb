Imports DalnoMex.Utilities
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' Growth day table. The flock number shown in row 1 lives in the shared FlockNumber object and
''' is sent as its own table.
''' </summary>
Public Class ManagmentGrowthDay
    Inherits cRSW2Table

    Private m_objFlockNum As FlockNumber

    Public Sub New()
        Me.m_intTableCommandID = 17  'Fix
        Me.enable_send_to = True
        Me._ShowColumnsHeader = False
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The loop finds the FlockNumber among the related objects, and the last match wins.
        ' If none is found, m_objFlockNum stays Nothing and transmit, display and update all
        ' throw.
        Me.CreateObjectReference(GetType(FlockNumber).Name, True, True)
        For i As Integer = 0 To Me._RelatedObjects.Count - 1
            If Me._RelatedObjects(i).GetType.Name = GetType(FlockNumber).Name Then
                Me.m_objFlockNum = Me._RelatedObjects(i)
            End If
        Next
    End Sub

    'Overrides TransmitData
    Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean
        'Set flock number (demand only)
        Me.m_objFlockNum.CopyData(DalnoMex.DataDirection.SEND)
        ' If the flock number fails to send, this table is not sent and False is returned.
        If (Me.m_objFlockNum.TransmitData(Primery, offset) = False) Then Return False
        'The order need to be send first the flock number and then this table
        Me.CopyData(DalnoMex.DataDirection.SEND)
        Return MyBase.TransmitData(Primery, offset)
    End Function


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If MyBase.Table_Version = 3 Then
            CopyDataVer3(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer3(ByVal data_direction As DalnoMex.DataDirection)
        ' Only the growth day goes into this table's buffer. The flock number travels in
        ' FlockNumber's own message.
        ElementConverter(conv_buf, Me.m_intGrowthDay, data_direction, 1, MyBase.IsBigEndian)
    End Sub

    Private m_intGrowthDay As Int16

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2   'col0=row number, col1 value
        Me.m_intTableTotalRows = 2  'row 0 is the growth day, row 1 is the flock number
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        If MyBase.Table_Version = 3 Then
            UpdateDataGridVer3(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer3(ByRef dg_table As DalnoMex.datagridTable)
        dg_table(0, 1) = Me.m_intGrowthDay             'growth day,Flock number
        dg_table(1, 1) = Me.m_objFlockNum.FlockNumber
        'Result Message will be used in the UI then make sure to call UpdateHelpArray (dg_table) for loading the current value in the help array
        MyBase.UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If MyBase.Table_Version = 3 Then
            ' The same table is passed as both arguments.
            UpdateStructVer3(dg_table, dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer3(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable)
        ' CUShort followed by storage into Int16 overflows above 32767. Validation keeps row 0
        ' within 1 to MAX_DAY (400).
        Me.m_intGrowthDay = CUShort(dg_table(0, 1))
        ' This writes into the shared FlockNumber object, so the FlockNumber table sees the
        ' new value too.
        Me.m_objFlockNum.FlockNumber = dg_table(1, 1)
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim min_limit As Object = 0
        Dim max_limit As Object = 0

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.VALID         'Valid value
        m_objCheckValidationResult.ErrorMsg = ""

        ' Row 0 is the growth day, from 1 to MAX_DAY. Row 1 is the flock number, from 1 to
        ' 99999. Any other row keeps limits of 0 and 0.
        Select Case row_num
            Case 0
                min_limit = 1
                max_limit = MAX_DAY
            Case 1
                min_limit = 1
                max_limit = 99999
        End Select

        'read the CheckMinMaxValue function description at Utilities class
        If CheckMinMaxValue(value, min_limit, max_limit) = False Then
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OUT_OF_RANGE 'Out of range
            m_objCheckValidationResult.ErrorMsg = SetLanguageKey("Rsw2_Msg0", New List(Of String) From {min_limit.ToString, "...", max_limit.ToString})
            'Set Error data here, in this stage we will use help array to set old value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            help_array(row_num, col_num) = value
        End If

        Return m_objCheckValidationResult

    End Function


End Class
