' Mirrors the controller's status-bar table, whose growth day, time, alarm flag, house mode,
' signature byte, lock state and current user CopyData moves between the conversion buffer and a
' private data holder. The outer class exposes these values read-only and adds change detection.
' SignaturesHasChanged and AlarmFlagHasChange compare the latest value with a stored reference and
' update that reference as they are read. The time is kept as a raw DOS-format number and turned
' into text only when it is asked for.
Imports DalnoMex
Imports SolnoLio

Public Class StatusBar

    Inherits cPlatinumProTable

    ''' <summary>
    ''' Plain holder that CopyData fills directly through its public fields; its properties are
    ''' read-only views except GrowthDay.
    ''' </summary>
    Private Class StatusBarInfoData

        Public m_intGrowthDay As Integer
        Public m_intTime As Short
        Public m_intAlarmFlag As Byte
        Public m_charHouseMode As Byte
        Public m_boolSignatureHasChanged As Byte

        Public m_boolIsControllerLocked As Boolean
        Public m_intCurrentUser As Byte

        Public Property GrowthDay() As Integer
            Get
                Return m_intGrowthDay
            End Get
            Set(ByVal value As Integer)
                m_intGrowthDay = value
            End Set
        End Property

        Public ReadOnly Property Time() As String
            Get
                ' The raw value is converted on every read, so Hour and Minute each run their own
                ' conversion.
                Return Utilities.FromDosTimeFormatToTime(m_intTime, Date_Part.Time_Of_Day)
            End Get
        End Property

        Public ReadOnly Property Hour() As String
            Get
                Return Time.Split(":")(0)
            End Get
        End Property

        Public ReadOnly Property Minute() As String
            Get
                Return Time.Split(":")(1)
            End Get
        End Property

        Public ReadOnly Property AlarmFlag() As Byte
            Get
                Return m_intAlarmFlag
            End Get
        End Property

        Public ReadOnly Property HouseMode() As Byte
            Get
                Return m_charHouseMode
            End Get
        End Property

        Public ReadOnly Property ControllerLocked() As Boolean
            Get
                Return m_boolIsControllerLocked
            End Get
        End Property

        Public ReadOnly Property CurrentUser() As Byte
            Get
                Return m_intCurrentUser
            End Get
        End Property

        Public ReadOnly Property SignatureHasChanged() As Byte
            Get
                Return m_boolSignatureHasChanged
            End Get
        End Property


    End Class

    Private m_objStatusBarInfoData As StatusBarInfoData

    ''' <summary>
    ''' Assigning Nothing to an Integer gives 0, so the first nonzero byte received counts as a
    ''' change.
    ''' </summary>
    Private m_intSignatureReference As Integer = Nothing
    Private m_intAlarmReference As Integer = Nothing

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 264
        m_objStatusBarInfoData = New StatusBarInfoData
        m_boolReadTableSizeFromController = True
    End Sub

    ''' <summary>
    ''' Returns the raw signature byte without touching the reference, so reading it never uses up a
    ''' pending change.
    ''' </summary>
    Public ReadOnly Property ControllerReadSignature() As Byte
        Get
            Return m_objStatusBarInfoData.SignatureHasChanged
        End Get
    End Property

    ''' <summary>
    ''' Holds the byte stored by the last SignaturesHasChanged read that found a change, or 0 before
    ''' any.
    ''' </summary>
    Public ReadOnly Property RNBLSignature() As Integer
        Get
            Return m_intSignatureReference
        End Get
    End Property

    ''' <summary>
    ''' Reading this has a side effect: when the received byte differs from the reference, it stores
    ''' the new byte and returns True, so the next read returns False until the controller sends
    ''' another value. For example, reference 0 and received 5 give True and reference 5, and
    ''' reading again gives False.
    ''' </summary>
    Public ReadOnly Property SignaturesHasChanged() As Boolean
        Get
            If m_intSignatureReference <> m_objStatusBarInfoData.SignatureHasChanged Then
                m_intSignatureReference = m_objStatusBarInfoData.SignatureHasChanged
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsSiren() As Boolean
        Get
            ' Any nonzero alarm flag counts as a siren, and only 0 means none.
            If m_objStatusBarInfoData.m_intAlarmFlag > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property GrowthDay() As Integer
        Get
            Return m_objStatusBarInfoData.GrowthDay
        End Get
    End Property

    Public ReadOnly Property CurrentTime() As Integer
        Get
            Return m_objStatusBarInfoData.m_intTime
        End Get
    End Property

    Public ReadOnly Property Time() As String
        Get
            Return Utilities.FromDosTimeFormatToTime(m_objStatusBarInfoData.m_intTime, Date_Part.Time_Of_Day)
        End Get
    End Property

    Public ReadOnly Property Hour() As String
        Get
            ' Takes the text before the first colon; if there is no colon, the whole text is
            ' returned.
            Return Time.Split(":")(0)
        End Get
    End Property

    Public ReadOnly Property Minute() As String
        Get
            Dim parts As String() = Time.Split(":")
            ' Text without a colon splits into one part, so an empty minute is returned instead of
            ' indexing past the array.
            If parts.Length = 1 Then
                Return String.Empty
            End If
            Return parts(1)
        End Get
    End Property

    Public ReadOnly Property AlarmFlagHasChange() As Boolean
        Get
            ' This is the same consume-on-read pattern as SignaturesHasChanged, using the alarm
            ' reference. With the reference starting at 0, a first flag of 3 returns True once and
            ' then False until the flag changes.
            If Not m_objStatusBarInfoData.m_intAlarmFlag = m_intAlarmReference Then
                m_intAlarmReference = m_objStatusBarInfoData.m_intAlarmFlag
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property AlarmFlag() As Byte
        Get
            Return m_objStatusBarInfoData.m_intAlarmFlag
        End Get
    End Property

    Public ReadOnly Property HouseMode() As Byte
        Get
            Return m_objStatusBarInfoData.m_charHouseMode
        End Get
    End Property

    Public ReadOnly Property ControllerLocked() As Boolean
        Get
            Return m_objStatusBarInfoData.m_boolIsControllerLocked
        End Get
    End Property

    Public ReadOnly Property CurrentUser() As Byte
        Get
            Return m_objStatusBarInfoData.m_intCurrentUser
        End Get
    End Property

    Public ReadOnly Property SignatureHasChanged() As Byte
        Get
            Return m_objStatusBarInfoData.m_boolSignatureHasChanged
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Writes a log entry on every call, before any conversion.
        Utilities.WriteLoggerFile("StatusBar", "CopyData", MsgType.Failure, 0, "CopyData.", 0)
        Dim cntr As Integer = 1

        ' Every field goes through ElementConverterA in this fixed sequence with the same counter
        ' variable and direction. The order and type of each field therefore decide how the buffer
        ' is read or written, and reordering or retyping a field changes how the values after it
        ' line up.
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_intGrowthDay, data_direction, cntr)
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_intTime, data_direction, cntr)
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_intAlarmFlag, data_direction, cntr)
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_charHouseMode, data_direction, cntr)
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_boolSignatureHasChanged, data_direction, cntr)
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_boolIsControllerLocked, data_direction, cntr)
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_intCurrentUser, data_direction, cntr)

    End Sub
End Class
