' Two cooperating tables carry the controller's clock. ManagmentDate holds day, month, a year
' offset and weekday as bytes under command 19, and ManagmentTime holds a 16-bit time of day under
' command 43 together with a linked ManagmentDate. After InitializeTable links them, an edit flows
' through CheckValidation and UpdateStruct, which sets both values and packs the date.
' TransmitData then sends the time first and the date after it. The grid puts the date in row 0
' and the time in row 1, both in column 1.
Imports SolnoLio
Imports DalnoMex

Public Class ManagmentDate
    Inherits cRSW2Table

    Private m_objDate As Date_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 19
    End Sub

    Public ReadOnly Property Item() As Date_Struct
        Get
            Return m_objDate
        End Get
    End Property

    Public Property MM() As Byte
        Get
            Return m_objDate.MM
        End Get
        Set(ByVal value As Byte)
            m_objDate.MM = value
        End Set
    End Property

    Public Property dd() As Byte
        Get
            Return m_objDate.dd
        End Get
        Set(ByVal value As Byte)
            m_objDate.dd = value
        End Set
    End Property

    Public Property yy() As Byte
        Get
            Return m_objDate.yy
        End Get
        Set(ByVal value As Byte)
            m_objDate.yy = value
        End Set
    End Property

    Public Property DayOfWeek() As Byte
        Get
            Return m_objDate.DayOfWeek
        End Get
        Set(ByVal value As Byte)
            m_objDate.DayOfWeek = value
        End Set
    End Property

    Public ReadOnly Property Version As Byte
        Get
            Return Table_Version
        End Get
    End Property

    Public Overrides Sub CopyData(data_direction As DataDirection)

        If Table_Version = 1 Then CopyDataVer1(data_direction)

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Dim offset As Integer = 1
        ' Fields map in the order day, month, year, weekday, starting at index 1 of conv_buf.
        ElementConverter(conv_buf, m_objDate.dd, data_direction, offset, IsBigEndian)
        ElementConverter(conv_buf, m_objDate.MM, data_direction, offset, IsBigEndian)
        ElementConverter(conv_buf, m_objDate.yy, data_direction, offset, IsBigEndian)
        ElementConverter(conv_buf, m_objDate.DayOfWeek, data_direction, offset, IsBigEndian)

    End Sub

End Class

Public Class ManagmentTime
    Inherits cRSW2Table

    Private m_deviceTime As UInt16
    Private m_objDate As New ManagmentDate
    Private m_blnUpdateFailed As Boolean

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 43
        _ShowColumnsHeader = False

        enable_send_to = True

    End Sub

    ''' <summary>
    ''' Returns the raw 16-bit device value widened to Single, with no formatting.
    ''' </summary>
    Public ReadOnly Property GetTime() As Single
        Get
            Return m_deviceTime
        End Get
    End Property

    Public ReadOnly Property GetFormatedTime() As String
        Get
            Return FromNumToTime(m_deviceTime)
        End Get

    End Property

    Public WriteOnly Property SetTime() As String
        Set(ByVal value As String)
            m_deviceTime = FromTimeToNum(value)
        End Set
    End Property

    Public Overloads Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        CreateObjectReference(GetType(ManagmentDate).Name, True, True)

        ' Every related object is scanned and the last ManagmentDate found wins. If none matches,
        ' the instance created with the field stays in use.
        For idx As Integer = 0 To _RelatedObjects.Count - 1
            If _RelatedObjects(idx).GetType.Name = GetType(ManagmentDate).Name Then
                m_objDate = _RelatedObjects(idx)
            End If
        Next

    End Sub

    Public Overrides Function TransmitData(Primery As Byte, offset As UShort) As Boolean
        m_intControllerID = Primery
        ' The time table is sent first and its result is not checked. The function returns the
        ' date table's transmission result.
        MyBase.TransmitData(conv_buf, Primery, m_intTableCommandID, Table_Version, m_intTotalTableDataSize, offset, 2)

        Return m_objDate.TransmitData(Primery, 0)

    End Function

    Public Overrides Sub CopyData(data_direction As DataDirection)

        If Table_Version = 1 Then
            CopyDataVer1(data_direction)

        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Try

            Dim offset As Integer = 1

            ElementConverter(conv_buf, m_deviceTime, data_direction, offset, IsBigEndian)

        Catch ex As Exception
            ' Errors are logged, not rethrown, so the caller carries on.
            WriteErrorToFile("ManagmentTime", "CopyDataVer1", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 2

        m_intTableTotalColumns = 2

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As DalnoMex.Lang)

        If Table_Version = 1 Then UpdateDataGridVer1(dg_table)

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        Try

            Dim date_time As DateTime
            ' The year byte is an offset from 2000, so yy 24, MM 3, dd 15 gives 15 March 2024. An
            ' impossible date throws here, before either cell is filled, and is only logged.
            date_time = New DateTime(m_objDate.yy + 2000, m_objDate.MM, m_objDate.dd)

            dg_table.AddData(FromNumToTime(m_deviceTime), 1, 1)

            ' The date text follows the current culture's short date pattern.
            dg_table.AddData(date_time.ToShortDateString(), 0, 1)

            UpdateHelpArray(dg_table)

        Catch ex As Exception
            WriteErrorToFile("ManagmentTime", "UpdateDataGridVer1", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
        End Try

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        m_blnUpdateFailed = False
        ' The same table is passed as both the source and the display argument.
        If Table_Version = 1 Then UpdateStructVer1(dg_table, dg_table)
        ' This only ever sets AbortTransmit to True and never clears it, so a True passed in by
        ' the caller survives.
        If m_blnUpdateFailed Then AbortTransmit = True

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridTable)

        Try

            Dim temp_time As DateTime

            temp_time = Nothing

            temp_time = dg_display(0, 1, -1)

            ' A year outside 2000 to 2255 overflows the Byte before any field changes.
            Dim year_offset As Byte = temp_time.Year - 2000
            ' Both cells are converted before any field is assigned, so a bad date or time cell
            ' leaves the stored date and time unchanged.
            Dim new_time As UInt16 = FromTimeToNum(dg_display(1, 1, -1))

            m_objDate.dd = temp_time.Day
            m_objDate.MM = temp_time.Month
            m_objDate.yy = year_offset
            ' Packs the new date into the date table's buffer so TransmitData can send it after
            ' the time. DayOfWeek keeps its last received value.
            m_objDate.CopyData(DataDirection.SEND)

            m_deviceTime = new_time

        Catch ex As Exception
            ' The exception is swallowed here, so this flag is the only way UpdateStruct learns of
            ' the failure.
            m_blnUpdateFailed = True
            WriteErrorToFile("ManagmentTime", "UpdateStructVer1", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
        End Try
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        ' Both bounds are 0, and these are also the numbers shown in the out-of-range message.
        Dim min_value = 0
        Dim max_value = 0

        ' Works on a copy of the previous table, so the caller's DataTable is not modified and
        ' gets changes only through the result.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OK
        m_objCheckValidationResult.ErrorMsg = ""

        Select Case col_num

            ' Column 1 holds the date and time text, which is accepted as entered without a range
            ' check and stored in help_array as the last accepted value.
            Case 1
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                help_array(row_num, col_num) = value
                Return m_objCheckValidationResult

            Case Else
                If Not CheckMinMaxValue(value, min_value, max_value) Then
                    m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.ValueOutOfRange
                    m_objCheckValidationResult.ErrorMsg = SetLanguageKey("Rsw2_Msg0", New List(Of String)({min_value.ToString, "...", max_value.ToString}))
                    ' A rejected value puts the cell back to the last accepted value kept in
                    ' help_array.
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                Else
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    help_array(row_num, col_num) = value
                End If
                Return m_objCheckValidationResult
        End Select

    End Function

End Class
