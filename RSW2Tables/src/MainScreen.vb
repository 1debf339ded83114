Imports SolnoLio, DalnoMex


''' <summary>
''' Decodes the controller's main status screen (table 44). The byte layout depends on
''' Table_Version: ver3 and ver4 differ, and any other version reads through the ver4 layout or a
''' default.
''' </summary>
Public Class MainScreen
    Inherits cRSW2Table
    Private main_screen As MainScreen_Struct
    Private main_screen_Ver4 As MainScreen_Ver_4_Struct

    ''' <summary>
    ''' Both layouts get their alarm object here, because either one may be decoded.
    ''' </summary>
    Sub New()
        main_screen.Initialize()
        main_screen_Ver4.Initialize()
        m_intTableCommandID = 44
    End Sub

    ''' <summary>
    ''' The property has no declared type, so it returns a boxed copy of the structure as Object.
    ''' Member access on it is late-bound, and nothing written through it reaches the field. Unknown
    ''' versions fall back to the ver4 layout.
    ''' </summary>
    Private ReadOnly Property ctr_main_screen_struct()
        Get
            Select Case Table_Version
                Case eRSW2_VersionProtocol.ver3
                    Return main_screen
                Case eRSW2_VersionProtocol.ver4
                    Return main_screen_Ver4
                Case Else
                    Return main_screen_Ver4
            End Select
        End Get
    End Property
#Region "Properties"
    Public ReadOnly Property Net_Alarm() As cNetAlarm
        Get
            Select Case Table_Version
                Case eRSW2_VersionProtocol.ver3
                    Return ctr_main_screen_struct.Net_Alarm
                Case eRSW2_VersionProtocol.ver4
                    Return main_screen_Ver4.Net_Alarm
                Case Else
                    Return main_screen_Ver4.Net_Alarm
            End Select
        End Get
    End Property
    ''' <summary>
    ''' The ver3 layout carries no growth day, so it returns an empty string. On ver4, the eant type
    ''' also returns an empty string. Otherwise the Short is converted to text.
    ''' </summary>
    Public ReadOnly Property Growth_Day() As String
        Get
            Select Case Table_Version
                Case eRSW2_VersionProtocol.ver3
                    Return ""
                Case eRSW2_VersionProtocol.ver4
                    If m_enumRSW2Type = RSW2_TYPES.eant Then Return ""
                    Return main_screen_Ver4.Growth_Day
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Any nonzero byte reads as True. Unknown versions give False here, although
    ''' ctr_main_screen_struct would fall back to ver4.
    ''' </summary>
    Public ReadOnly Property Feed_By_Qty As Boolean
        Get
            Select Case Table_Version
                Case eRSW2_VersionProtocol.ver3
                    Return ctr_main_screen_struct.Feed_By_Qty
                Case eRSW2_VersionProtocol.ver4
                    Return main_screen_Ver4.Feed_By_Qty
                Case Else
                    Return False
            End Select

        End Get
    End Property
    Public ReadOnly Property Feed_Cycle As Boolean
        Get
            Select Case Table_Version
                Case eRSW2_VersionProtocol.ver3
                    Return ctr_main_screen_struct.Feed_Cycle
                Case eRSW2_VersionProtocol.ver4
                    Return main_screen_Ver4.Feed_Cycle
                Case Else
                    Return False
            End Select
        End Get
    End Property
    ''' <summary>
    ''' The raw Short goes through WeightToViewNoFormat and is rounded to zero places. Fix then
    ''' drops any fraction left, so the result is a whole number. Unknown versions give 0.
    ''' </summary>
    Public ReadOnly Property Silo2() As Single
        Get
            Select Case Table_Version
                Case eRSW2_VersionProtocol.ver3
                    Return Fix(Me.RoundNumber(WeightToViewNoFormat(CType(main_screen.silo2_qty, Single)), 0))
                Case eRSW2_VersionProtocol.ver4
                    Return Fix(Me.RoundNumber(WeightToViewNoFormat(CType(main_screen_Ver4.silo2_qty, Single)), 0))
                Case Else
                    Return 0.0
            End Select
        End Get
    End Property
    Public ReadOnly Property Silo1() As Single
        Get
            Select Case Table_Version
                Case eRSW2_VersionProtocol.ver3
                    Return Fix(Me.RoundNumber(WeightToViewNoFormat(CType(main_screen.silo1_qty, Single)), 0))
                Case eRSW2_VersionProtocol.ver4
                    Return Fix(Me.RoundNumber(WeightToViewNoFormat(CType(main_screen_Ver4.silo1_qty, Single)), 0))
                Case Else
                    Return 0.0
            End Select
        End Get
    End Property
    Public ReadOnly Property DailyFeed1() As Single
        Get
            Select Case Table_Version
                Case eRSW2_VersionProtocol.ver3
                    Return Fix(Me.RoundNumber(WeightToViewNoFormat(CType(main_screen.DailyFeed1, Single)), 0))
                Case eRSW2_VersionProtocol.ver4
                    Return Fix(Me.RoundNumber(WeightToViewNoFormat(CType(main_screen_Ver4.DailyFeed1, Single)), 0))
                Case Else
                    Return 0.0
            End Select
        End Get
    End Property
    Public ReadOnly Property DailyFeed2() As Single
        Get
            Select Case Table_Version
                Case eRSW2_VersionProtocol.ver3
                    Return Fix(Me.RoundNumber(WeightToViewNoFormat(CType(main_screen.DailyFeed2, Single)), 0))
                Case eRSW2_VersionProtocol.ver4
                    Return Fix(Me.RoundNumber(WeightToViewNoFormat(CType(main_screen_Ver4.DailyFeed2, Single)), 0))
                Case Else
                    Return 0.0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' LANG_KEY_ON_OFF turns the raw state byte into display text. Unknown versions give an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property Auger1() As String
        Get
            Select Case Table_Version
                Case eRSW2_VersionProtocol.ver3
                    Return LANG_KEY_ON_OFF(main_screen.Auger1)
                Case eRSW2_VersionProtocol.ver4
                    Return LANG_KEY_ON_OFF(main_screen_Ver4.Auger1)
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property Auger2() As String
        Get
            Select Case Table_Version
                Case eRSW2_VersionProtocol.ver3
                    Return LANG_KEY_ON_OFF(main_screen.Auger2)
                Case eRSW2_VersionProtocol.ver4
                    Return LANG_KEY_ON_OFF(main_screen_Ver4.Auger2)
                Case Else
                    Return ""
            End Select
        End Get
    End Property
#End Region 'Propreties
    ''' <summary>
    ''' The engine (ValbeTix) reads the main screen through this each cycle. The
    ''' table comes into conv_buf; the result is the message assembly's protocol error, 0
    ''' (NO_ERROR) when the table came. ReloadProtocolConfig is the engine's own flag.
    ''' </summary>
    Public Function ReadMainScreen(ByVal Primary As Byte, ByVal ReloadProtocolConfig As Boolean) As Integer
        If ReadData(Primary, 0US) Then Return 0
        Return CInt(m_objCommunicationMessageAssembly.GetProtocolError())
    End Function
    Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object,
                         Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub
    ''' <summary>
    ''' Only ver3 and ver4 are decoded. For any other version the buffer is ignored and both
    ''' structures keep their previous values.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = eRSW2_VersionProtocol.ver3 Then
            CopyDataVer3(data_direction)
        ElseIf Table_Version = eRSW2_VersionProtocol.ver4 Then
            CopyDataVer4(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' The offset starts at 1 and carries from call to call, so the order of these calls is the
    ''' wire layout. Reordering them, or changing a field's type, shifts every field after it.
    ''' </summary>
    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim index As Integer = 1

        GetAlarmsPart(index, Me.main_screen.Net_Alarm)
        ElementConverter(conv_buf, Me.main_screen.DailyFeed1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.DailyFeed2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.silo1_qty, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.silo2_qty, data_direction, index, IsBigEndian)

        ElementConverter(conv_buf, Me.main_screen.Mode, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.Auger1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.Auger2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.Alarm, data_direction, index, IsBigEndian)

        ElementConverter(conv_buf, Me.main_screen.Feed_By_Qty, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.Feed_Cycle, data_direction, index, IsBigEndian)
    End Sub

    ''' <summary>
    ''' This is the same order as ver3, except that Flock (Integer) follows the alarm part and
    ''' Growth_Day (Short) follows silo2_qty.
    ''' </summary>
    Private Sub CopyDataVer4(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        GetAlarmsPart(index, Me.main_screen_Ver4.Net_Alarm)
        ElementConverter(conv_buf, Me.main_screen_Ver4.Flock, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen_Ver4.DailyFeed1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen_Ver4.DailyFeed2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen_Ver4.silo1_qty, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen_Ver4.silo2_qty, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen_Ver4.Growth_Day, data_direction, index, IsBigEndian)

        ElementConverter(conv_buf, Me.main_screen_Ver4.Mode, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen_Ver4.Auger1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen_Ver4.Auger2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen_Ver4.Alarm, data_direction, index, IsBigEndian)

        ElementConverter(conv_buf, Me.main_screen_Ver4.Feed_By_Qty, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen_Ver4.Feed_Cycle, data_direction, index, IsBigEndian)
    End Sub

    ''' <summary>
    ''' The field types set the wire sizes: Short takes two bytes and Byte takes one. Keep them in
    ''' step with CopyDataVer3.
    ''' </summary>
    Public Structure MainScreen_Struct
        Public Net_Alarm As cNetAlarm
        Public DailyFeed1 As Short
        Public DailyFeed2 As Short
        Public silo1_qty As Short
        Public silo2_qty As Short

        Public Mode As Byte
        Public Auger1 As Byte
        Public Auger2 As Byte
        Public Alarm As Byte
        Public Feed_By_Qty As Byte
        Public Feed_Cycle As Byte

        ''' <summary>
        ''' Net_Alarm is a class reference. Without this call it stays Nothing when GetAlarmsPart
        ''' fills it.
        ''' </summary>
        Sub Initialize()
            Net_Alarm = New cNetAlarm
        End Sub
    End Structure
    Public Structure MainScreen_Ver_4_Struct
        Public Net_Alarm As cNetAlarm
        Public Flock As Integer
        Public DailyFeed1 As Short
        Public DailyFeed2 As Short
        Public silo1_qty As Short
        Public silo2_qty As Short
        Public Growth_Day As Short
        Public Mode As Byte
        Public Auger1 As Byte
        Public Auger2 As Byte
        Public Alarm As Byte
        Public Feed_By_Qty As Byte
        Public Feed_Cycle As Byte

        Sub Initialize()
            Net_Alarm = New cNetAlarm
        End Sub
    End Structure

End Class
