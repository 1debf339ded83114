' ControllerDate packs day, month, year and weekday bytes into fixed buffer positions, in either
' direction. Time keeps the device clock as a number and, in InitializeTable, gets the
' ControllerDate object through which it handles the date. Grid display, editing and sending all
' dereference that object, so InitializeTable must run before the other overrides. On edit,
' UpdateStruct parses the date row, fills and packs the date object, then converts the time.
' TransmitData then sends time and date as two separate commands.
Imports SolnoLio

Public Class ControllerDate
    Inherits cEmptyTable

    Private m_structControllerDate As DalnoMex.structControllerDate

    Public Sub New()
        m_intTableCommandID = 92
        _ShowColumnsHeader = True
    End Sub

    ''' <summary>
    ''' Time uses this version to decide whether a weekday row is shown.
    ''' </summary>
    Public ReadOnly Property Version() As Byte
        Get
            Return Table_Version()
        End Get
    End Property

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Try
            ' Both directions use the same positions, so sending and receiving share one layout. A
            ' failure is rethrown with the inner exception text appended.
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structControllerDate.Day, data_direction, 1) ' 1 = DAY
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structControllerDate.Month, data_direction, 2) ' 2 = Month
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structControllerDate.Year, data_direction, 3) ' 3 = Year
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structControllerDate.Day_Of_Week, data_direction, 4) ' 4 = Day_Of_Week
        Catch ex As Exception
            Throw New Exception(("Failed To Copy Data of command 92 (WeekOfFlock):".ToString & Chr(13) & Chr(10)) + ex.ToString)
        End Try

    End Sub

    Public Property MM() As Byte
        Get
            Return m_structControllerDate.Month
        End Get
        Set(ByVal value As Byte)
            m_structControllerDate.Month = value
        End Set
    End Property

    Public Property dd() As Byte
        Get
            Return m_structControllerDate.Day
        End Get
        Set(ByVal value As Byte)
            m_structControllerDate.Day = value
        End Set
    End Property

    Public Property yy() As Byte
        Get
            Return m_structControllerDate.Year
        End Get
        Set(ByVal value As Byte)
            m_structControllerDate.Year = value
        End Set
    End Property
    Public Property Day_Of_Week() As Byte
        Get
            Return m_structControllerDate.Day_Of_Week
        End Get
        Set(ByVal value As Byte)
            m_structControllerDate.Day_Of_Week = value
        End Set
    End Property
End Class


Public Class Time
    Inherits cTable

#Region "Variables"
    ''' <summary>
    ''' Clock time held as the number FromTimeToNum produces, and shown again through FromNumToTime.
    ''' </summary>
    Protected m_intDeviceTime As Single
    Private m_objDeviceDate As ControllerDate
#End Region

#Region "properties"
    Public ReadOnly Property GetTime() As Single
        Get
            Return m_intDeviceTime
        End Get
    End Property
    Public WriteOnly Property SetTime() As String
        Set(ByVal Value As String)
            m_intDeviceTime = DalnoMex.Utilities.FromTimeToNum(Value)
        End Set
    End Property

#End Region


    Public Sub New()
        m_intTableCommandID = 93

        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_objDeviceDate = CreateObjectReference("ControllerDate", True, True)


    End Sub

    Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean

        m_intControllerID = Primery

        ' Time is sent first through the base transmit. This method's result is True only when
        ' both the time and the date are sent.
        Dim timeSent As Boolean = MyBase.TransmitData(conv_buf, Primery, m_intTableCommandID, Table_Version, m_intTotalTableDataSize, offset, 2)
        ' The date send is the left operand of AndAlso, so it runs whatever the time result was,
        ' and it always uses offset 0.
        Return m_objDeviceDate.TransmitData(Primery, 0) AndAlso timeSent

    End Function


    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Try
            DalnoMex.Utilities.ElementConverter(conv_buf, m_intDeviceTime, data_direction, 1)
        Catch
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        ' Version 1 or higher adds a third row for the weekday name, after the time (row 0) and
        ' the date (row 1).
        If m_objDeviceDate.Version >= 1 Then
            m_intTableTotalRows = 3

        Else
            m_intTableTotalRows = 2
        End If

        m_intTableTotalColumns = 2

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        Try
            Dim date1 As DateTime
            ' yy counts years from 2000. An impossible stored day or month makes the Date
            ' constructor throw, and the catch then leaves the grid unfilled and the help array
            ' unchanged.
            date1 = DateTime.Parse(New Date(2000 + m_objDeviceDate.yy, m_objDeviceDate.MM, m_objDeviceDate.dd))

            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_intDeviceTime), 0, 1)
            dg_table.AddData(date1, 1, 1)
            ' Day_Of_Week is used directly as the index into the weekday-name keys.
            dg_table.AddData(DalnoMex.Utilities.LANG_KEY_NAME_OF_DAYS_OF_WEEK(m_objDeviceDate.Day_Of_Week), 2, 1)

            UpdateHelpArray(dg_table)
        Catch ex As Exception

        End Try

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Dim date1 As New Date

        Try

            date1 = DateTime.Parse(dg_table(1, 1))
            m_objDeviceDate.dd = date1.Day
            m_objDeviceDate.MM = date1.Month
            ' A year before 2000 or after 2255 does not fit the Byte. The conversion throws, which
            ' sets AbortTransmit.
            m_objDeviceDate.yy = date1.Year - 2000
            ' DayOfWeek counts Sunday as 0, the same numbering used to pick the weekday name for
            ' display.
            m_objDeviceDate.Day_Of_Week = date1.DayOfWeek
            ' The date is packed into its buffer here, so a later transmit sends the edited date.
            m_objDeviceDate.CopyData(DalnoMex.DataDirection.FromPCToDevice)


            m_intDeviceTime = DalnoMex.Utilities.FromTimeToNum(dg_table(0, 1))
        Catch ex As Exception
            ' Fields assigned before the failure keep their new values. The caller can use
            ' AbortTransmit to skip sending.
            AbortTransmit = True
        End Try

    End Sub
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.Valid
        m_objCheckValidationResult.ErrorMsg = ""

        ' A value that fails the default check is replaced by the last accepted value from
        ' help_array. The result still carries the Valid code and an empty message.
        If Not MyBase.CheckDefaultValidation(value) = DalnoMex.CheckValidErrorCodes.Valid Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' The row is identified by the text key in column 0, not by its index.
        Select Case CStr(TableDataBeforeChange.Rows(row_num)(0))
            Case "TimeAndDate_Date"
                Dim date1 As DateTime
                ' Parsing uses the current culture. If the text does not parse, the previous value
                ' is restored from help_array.
                If Not DateTime.TryParse(value, date1) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                End If
                ' A valid date also refreshes the weekday row (row 2) in the same result, so the
                ' grid shows the matching weekday before anything is sent.
                m_objCheckValidationResult.CheckValidationChanges.Rows(2)(col_num) = DalnoMex.Utilities.LANG_KEY_NAME_OF_DAYS_OF_WEEK(date1.DayOfWeek)
        End Select

        ' help_array keeps the last accepted value for each cell, and the restore paths above read
        ' from it.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value : help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function
End Class
