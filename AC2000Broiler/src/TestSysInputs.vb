' Defines controller tables for hardware test readings, each bound to a command ID set in its
' constructor and handled in the same sequence. CopyData converts between conv_buf and the class's
' fields, starting at conv_buf index 1 and gated on Table_Version. SetRowsAndColsNum sizes the
' grid, and ConvertDataFromStructureToDataTable writes the fields into a datagridTable.
' RelaysStatus has no grid step, and its bitmask is consumed by RelaysTest. TestPulse and
' TestPulseNew share command 60 but differ in counter width and in which table versions they
' accept.
Imports DalnoMex

Public Class RelaysStatus
    Inherits SolnoLio.cAC2000Table

    ''' <summary>
    ''' 32-bit relay state bitmask; RelaysTest.RelayLight decides which bit belongs to which relay.
    ''' </summary>
    Public Relays_Status As UInteger


    Sub New()
        m_intTableCommandID = 56
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only table version 1 is converted; any other version leaves Relays_Status as it was.
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim ixConvBuf As Integer
        ixConvBuf = 1
        Try
            ' Conversion starts at conv_buf index 1, not 0.
            Utilities.ElementConverter(Me.conv_buf, Me.Relays_Status, data_direction, ixConvBuf, Me.IsBigEndian)

        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class

Public Class TestDigitalInput
    Inherits SolnoLio.cAC2000Table
    Private m_structDigIn As DigIn_Temp_Struct
    ''' <summary>
    ''' The array field is Nothing until init runs, which is why the constructor calls init before
    ''' any CopyData. ReDim DigIn(1) gives two bytes, indexes 0 and 1.
    ''' </summary>
    Structure DigIn_Temp_Struct
        Dim DigIn() As Byte
        Public Sub init()
            ReDim DigIn(1)
        End Sub
    End Structure

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 65
        m_structDigIn.init()
        m_boolRefreshTable = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub


    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim ixConvBuf As Integer
        Dim ix As Integer
        ixConvBuf = 1
        ' Converts both input bytes in index order.
        For ix = 0 To m_structDigIn.DigIn.Length - 1
            Utilities.ElementConverter(Me.conv_buf, Me.m_structDigIn.DigIn(ix), data_direction, ixConvBuf, Me.IsBigEndian)
        Next
    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer
        ' The upper bound is m_intTableTotalRows itself, not minus one. With one row the loop
        ' makes two passes, filling positions (0, 0) and (0, 1) from the two DigIn bytes, matching
        ' the two columns.
        For i = 0 To m_intTableTotalRows
            dg_table.Item(0, i) = Me.m_structDigIn.DigIn(i).ToString
        Next
        MyBase.UpdateHelpArray(dg_table)
    End Sub

End Class

Public Class TestAnalogInput
    Inherits SolnoLio.cAC2000Table
    Private m_structAnalog As test_Analog_Struct
    Structure test_Analog_Struct
        Dim Analog() As Int16
        Public Sub init()
            ' Four values, indexes 0 to 3.
            ReDim Analog(3)
        End Sub
    End Structure

    Public Sub New()
        MyBase.New()
        m_boolRefreshTable = True
        m_intTableCommandID = 64
        m_structAnalog.init()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim ixConvBuf As Integer
        Dim ix As Integer
        ixConvBuf = 1
        ' Unlike its sibling tables, this conversion has no version check, so all four values are
        ' converted for any table version.
        For ix = 0 To m_structAnalog.Analog.Length - 1
            Utilities.ElementConverter(Me.conv_buf, Me.m_structAnalog.Analog(ix), data_direction, ixConvBuf, Me.IsBigEndian)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Four columns for ControllerType 31, a PH05 unit or major version 8 and up, otherwise
        ' three. For example, a major version 7 controller of another type shows only the first
        ' three analog values, although all four are converted.
        If ControllerType = 31 Or ACType = AC2000Type.PH05 Or ControllerVersionMajor >= 8 Then
            m_intTableTotalColumns = 4
        Else
            m_intTableTotalColumns = 3
        End If
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        Dim i As Integer
        ' Iterates over the columns rather than the rows, so the column count from
        ' SetRowsAndColsNum decides how many analog values appear.
        For i = 0 To m_intTableTotalColumns - 1
            dg_table.Item(0, i) = Me.m_structAnalog.Analog(i)
        Next
        MyBase.UpdateHelpArray(dg_table)
    End Sub

End Class

Public Class TestPulse
    Inherits SolnoLio.cAC2000Table

    Private Pulse As Short
    Public Sub New()
        MyBase.New()
        m_boolRefreshTable = True
        m_intTableCommandID = 60
    End Sub

    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        ' Sized to three bytes, indexes 0 to 2, with conversion starting at index 1.
        ReDim conv_buf(2)
        ' Two bytes per day, so day 5 gives offset 8. The passed offset is overwritten. Day 0
        ' would make the value -2, so no read is made for it.
        If m_intGrowthDay < 1 Then
            Return False
        End If
        offset = CUShort((m_intGrowthDay - 1) * 2)
        ' Requests two bytes at the day's offset for this command and table version, and passes
        ' the base result through.
        If MyBase.ReadData(conv_buf, Primary, m_intTableCommandID, 2, offset, CType(Me.Table_Version, TableVersion)) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Accepts version 1 or any later version, unlike the tables that require exactly 1.
        If Me.Table_Version >= 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim ixConvBuf As Integer
        ixConvBuf = 1
        Try
            Utilities.ElementConverter(Me.conv_buf, Me.Pulse, data_direction, ixConvBuf, Me.IsBigEndian)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 1
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Me.Table_Version >= 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Zero-padded to at least five digits: 42 becomes "00042" and -42 becomes "-00042".
        dg_table.Item(0, 0) = String.Format("{0:00000}", Me.Pulse)
        MyBase.UpdateHelpArray(dg_table)
    End Sub


End Class

''' <summary>
''' Same command as TestPulse but holds a 64-bit unsigned counter and uses the inherited ReadData
''' without a growth-day offset.
''' </summary>
Public Class TestPulseNew
    Inherits SolnoLio.cAC2000Table

    Private Pulse As ULong
    Public Sub New()
        MyBase.New()
        m_boolRefreshTable = True
        m_intTableCommandID = 60
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Versions below 4 leave Pulse unchanged.
        If Me.Table_Version >= 4 Then
            CopyDataVer4(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)
        Dim ixConvBuf As Integer
        ixConvBuf = 1
        Try
            Utilities.ElementConverter(Me.conv_buf, Me.Pulse, data_direction, ixConvBuf, Me.IsBigEndian)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 1
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Me.Table_Version >= 4 Then
            UpdateDataGridVer4(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer4(ByRef dg_table As datagridTable)
        ' Padding sets only a minimum width: 123456 is shown in full as "123456".
        dg_table.Item(0, 0) = String.Format("{0:00000}", Me.Pulse)
        MyBase.UpdateHelpArray(dg_table)
    End Sub

End Class

Public Class TestScales
    Inherits SolnoLio.cAC2000Table
    Private m_structScale As Scale_Temp_Struct
    Structure Scale_Temp_Struct
        Dim Scale() As Int16
        Public Sub init()
            ' Two scale readings, indexes 0 and 1.
            ReDim Scale(1)
        End Sub
    End Structure

    Public Sub New()
        MyBase.New()
        m_boolRefreshTable = True
        m_intTableCommandID = 74
        m_structScale.init()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim ixConvBuf As Integer
        Dim ix As Integer

        ixConvBuf = 1
        For ix = 0 To m_structScale.Scale.Length - 1
            Utilities.ElementConverter(Me.conv_buf, Me.m_structScale.Scale(ix), data_direction, ixConvBuf, Me.IsBigEndian)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer
        ' As in TestDigitalInput, the inclusive bound gives two passes for one row, one per scale.
        For i = 0 To m_intTableTotalRows
            ' Only positive readings are converted for display; zero or negative readings show the
            ' literal text "LangKeyError".
            If (Me.m_structScale.Scale(i) > 0) Then
                dg_table.Item(0, i) = UnSign_to_Unsign_Int(Me.m_structScale.Scale(i))
            Else
                dg_table.Item(0, i) = "LangKeyError"
            End If

        Next
        MyBase.UpdateHelpArray(dg_table)
    End Sub

End Class

Public Class TestDisplayVersion
    Inherits SolnoLio.cAC2000Table
    ''' <summary>
    ''' Seven bytes, indexes 0 to 6.
    ''' </summary>
    Private cVersion(6) As Byte
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 1
        ' This table is shown without column headers.
        _ShowColumnsHeader = False
        m_boolRefreshTable = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' This table converts only at version 0, unlike the others in this file.
        If Me.Table_Version = 0 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Try
            Dim ixConvBuf As Integer
            Dim ix As Integer

            ixConvBuf = 1
            For ix = 0 To 6
                Utilities.ElementConverter(Me.conv_buf, Me.cVersion(ix), data_direction, ixConvBuf, Me.IsBigEndian)
            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Me.Table_Version = 0 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Only bytes 3, 4 and 5 are shown, as major, two-digit minor and two-digit revision; bytes
        ' 3, 7 and 2 give "3.07r02". Only cell (0, 1) is written.
        dg_table.Item(0, 1) = CStr(cVersion(3) & "." & Format(cVersion(4), "00") & "r" & Format(cVersion(5), "00"))
    End Sub

End Class
