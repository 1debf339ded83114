Imports System.Windows.Forms
Imports DalnoMex
Imports DalnoMex.Utilities
Public Class Version
    Inherits cEmptyTable
    Private m_enumControlType As ControllerType
    Public Sub New(ControlType As ControllerType, IsBigEndian As Boolean)
        m_enumControlType = ControlType
        m_intTableCommandID = 01
        m_enumTableVersion = TableVersion.A
        If IsACFamily(m_enumControlType) Then m_enumTableVersion = TableVersion.AC
        m_intTotalTableDataSize = 6
        If m_enumControlType = DalnoMex.ControllerType.UX300 Then
            m_enumTableVersion = TableVersion.UX300
            m_intTotalTableDataSize = 8
        End If
        Me.IsBigEndian = IsBigEndian
    End Sub
    Private m_intCommunicationVersion As UInt16
    Private m_intControllerSoftwareVersion As UInt32
    Public ReadOnly Property MemoryVersion As Byte
        Get
            MemoryVersion = Nothing
            MemoryVersion = CByte(m_intCommunicationVersion And &HFF)
        End Get
    End Property
    Public ReadOnly Property ControllerType As Byte
        Get
            ControllerType = Nothing
            ControllerType = CByte((CUShort(m_intCommunicationVersion >> 8) And &H7F))
        End Get
    End Property
    Public ReadOnly Property VerSoftMajor As Byte
        Get
            VerSoftMajor = Nothing
            VerSoftMajor = CByte(m_intControllerSoftwareVersion >> 16 And &HFF)
        End Get
    End Property
    Public ReadOnly Property VerSoftMinor As Byte
        Get
            VerSoftMinor = Nothing
            VerSoftMinor = CByte(m_intControllerSoftwareVersion >> 8 And &HFF)
        End Get
    End Property
    Public ReadOnly Property VerSoftRevision As Byte
        Get
            VerSoftRevision = Nothing
            VerSoftRevision = CByte(m_intControllerSoftwareVersion And &HFF)
        End Get
    End Property
    Public Property TableVersion As TableVersion
        Get
            Return m_enumTableVersion
        End Get
        Set(ByVal value As TableVersion)
            m_enumTableVersion = value
        End Set
    End Property
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    Public Function ReadDataAndControlType(Primery As Byte, offset As Short) As Boolean
        ReadDataAndControlType = Nothing
        m_intControllerID = Primery
        ReDim conv_buf(0 To m_intTotalTableDataSize)
        ReadDataAndControlType = ReadData(conv_buf, Primery, m_intTableCommandID, CUShort(m_intTotalTableDataSize), CUShort(offset), m_enumTableVersion)
    End Function
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim IntIndx As Integer = 1
        ElementConverter(conv_buf, m_intCommunicationVersion, data_direction, IntIndx, IsBigEndian)
        If m_enumControlType = DalnoMex.ControllerType.UX300 Then ElementConverterB(0S, IntIndx)
        ElementConverter(conv_buf, m_intControllerSoftwareVersion, data_direction, IntIndx, IsBigEndian)
    End Sub
End Class
Public Class cCommandSize
    Inherits cEmptyTable
    Private m_intRequestedTableSize As Integer
    Private m_boolLog As Boolean
    Public ReadOnly Property RequestedTableSize As Integer
        Get
            Return m_intRequestedTableSize
        End Get
    End Property
    Public Property Log As Boolean
        Get
            Return m_boolLog
        End Get
        Set(value As Boolean)
            m_boolLog = value
        End Set
    End Property
    Public Sub New()
        m_boolLog = False
        m_intRecordSize = 4
        m_enumTableVersion = TableVersion.A
        m_intTotalTableDataSize = 4
    End Sub
    Public Overrides Function ReadData(ByRef buffer() As Byte, Primary As Byte, TableCommand As Short, TableSize As UShort, Offset As UShort, TableVersion As TableVersion) As Boolean
        Return True
    End Function
    Public Overrides Function ReadData(Primary As Byte, offset As UInt16) As Boolean
        Return MyBase.GetCommandSize()
    End Function
    Public Overrides Function ReadData(Primary As Byte, bytes_to_read As UShort, offset As UShort) As Boolean
        Return True
    End Function
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim IntIndx As Short = 1
        ElementConverterA(conv_buf, m_intRequestedTableSize, data_direction, IntIndx)
    End Sub
End Class
Public Class cNetAlarm
    Implements IDisposable
    Public Alarm_Info As Short
    Public AlarmsIDs As List(Of String)
    Public Alarm As List(Of Short)
    Public Language As Lang
    Public AlarmsFile As String
    Public Sub Copy(FromSrc As cNetAlarm)
        Alarm.Clear()
        AlarmsIDs.Clear()
        Alarm.AddRange(FromSrc.Alarm)
        Me.Alarm_Info = FromSrc.Alarm_Info
        AlarmsIDs.AddRange(FromSrc.AlarmsIDs)
    End Sub
    Public Sub New()
        Alarm = New List(Of Short)
        AlarmsIDs = New List(Of String)
    End Sub
    Public Sub SetAlarmID()
        Dim alarm_code_as_string As String
        If AlarmsIDs Is Nothing Then AlarmsIDs = New List(Of String)
        AlarmsIDs.Clear()
        For i As Short = 1 To AlarmCount
            Try
                alarm_code_as_string = Me.AlarmCode(i - 1) & "#" & Me.AlarmStatus(i).ToString & "#" & Me.AlarmAttribute(i - 1).ToString
                If Not AlarmsIDs.Contains(alarm_code_as_string) Then AlarmsIDs.Add(alarm_code_as_string)
            Catch ex As Exception
                WriteErrorToFile("GenericTables", "SetAlarmID", 0, 0, ex.Message)
            End Try

        Next i
    End Sub
    Public Function AlarmExist(AlarmID As String) As Boolean
        Return AlarmsIDs.Contains(AlarmID)
    End Function
    Public Function AlarmExist(AlarmCode As Short) As Boolean
        Return Alarm.Contains(AlarmCode)
    End Function
    Public ReadOnly Property AlarmCount As Integer
        Get
            Return CInt((Alarm_Info >> 8) And &HFF)
        End Get
    End Property
    Default Public ReadOnly Property AlarmCode(index As Integer) As Integer
        Get
            Return Alarm(index) And &HFF
        End Get
    End Property
    Public ReadOnly Property AlarmAttribute(index As Integer) As Integer
        Get
            Return CInt(CShort(Alarm(index) >> 8) And &HFF)
        End Get
    End Property
    Public ReadOnly Property AlarmStatus(index As Integer) As Alarm_Status
        Get
            Dim status As Short = Nothing
            status = CShort((Alarm_Info >> (index - 1 And &HF)) And &H1)
            If AlarmCount >= index Then
                Return If(status = 0, Alarm_Status.Alarm_Yes, Alarm_Status.Alarm_No)
            Else
                Return Alarm_Status.Alarm_Empty
            End If
        End Get
    End Property
    Public ReadOnly Property Global_Alarm_Status() As Alarm_Status
        Get
            If AlarmCount = 0 Then Return Alarm_Status.Alarm_Empty
            If (Alarm_Info And &H1F) = 0 Then
                Return Alarm_Status.Alarm_Yes
            Else
                Return Alarm_Status.Alarm_No
            End If
        End Get
    End Property
    Public ReadOnly Property AlarmStringACFamily(index As Integer) As String
        Get
            Dim st As String = String.Format("Alarm_List_{0}", AlarmCode(index - 1))
            Try
                Dim lst_as_chr As New List(Of String)({"A", "B", "C", "D", "E", "F"})
                If AlarmAttribute(index - 1) Then
                    If (AlarmCode(index - 1) And &HFF) = 113 Then
                        If index < 7 Then
                            st = String.Format("{0}||${1}", st, lst_as_chr(index))
                        End If
                    End If
                End If
            Catch ex As Exception
                WriteErrorToFile("cNetAlarm", "AlarmStringACFamily", 0, 0, ex.ToString())
            End Try

            Return st
        End Get
    End Property
    Public ReadOnly Property AlarmString(index As Integer) As String
        Get
            Dim al As String = String.Format("Alarm_List_{0}", AlarmCode(index - 1))
            If AlarmAttribute(index - 1) Then al = String.Format("{0}{1}{2}", al, "||", AlarmAttribute(index - 1))
            Return al
        End Get
    End Property
    Public ReadOnly Property AlarmString(index As Integer, alarmNumber As String)
        Get
            Dim al As String = String.Format("Alarm_List_{0}", AlarmCode(index))
            al = String.Format("{0}{1}{2}", al, "||", alarmNumber)
            Return al
        End Get
    End Property
#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Utilities.DisposeObject(Alarm)
                Utilities.DisposeObject(AlarmsIDs)
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code, put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
Public Class NetAlarm
    Inherits cEmptyTable
    Private m_objAlarms As cNetAlarm
    Private m_intOldAlarms As Integer
    Public Property ap As cNetAlarm
        Get
            Return m_objAlarms
        End Get
        Set(value As cNetAlarm)
            m_objAlarms = value
        End Set
    End Property
    Public ReadOnly Property AlarmInfo As Short
        Get
            Return m_objAlarms.Alarm_Info
        End Get
    End Property
    Default Public ReadOnly Property Alarm(index As Integer) As Short
        Get
            Return m_objAlarms.Alarm(index - 1)
        End Get
    End Property
    Public ReadOnly Property AlarmCount As Integer
        Get
            Return CInt((AlarmInfo >> 8) And &HFF)
        End Get
    End Property
    Public ReadOnly Property AlarmCode(index As Integer) As Integer
        Get
            Return CInt(Alarm(index)) And &HFF
        End Get
    End Property
    Public ReadOnly Property Global_Alarm_Status() As Alarm_Status
        Get
            If AlarmCount = 0 Then Return Alarm_Status.Alarm_Empty
            If (AlarmInfo And &H1F) = 0 Then
                Return Alarm_Status.Alarm_Yes
            Else
                Return Alarm_Status.Alarm_No
            End If
        End Get
    End Property
    ''' <summary>
    ''' The alarms that CopyData last filled.
    ''' </summary>
    Public ReadOnly Property NetAlarm As cNetAlarm
        Get
            Return m_objAlarms
        End Get
    End Property
    ''' <summary>
    ''' Reads the alarm table of controller ControllerNumber into conv_buf; CopyData converts it.
    ''' </summary>
    Public Function ReadAlarm(ByVal ControllerNumber As Integer) As Boolean
        Return ReadData(CByte(ControllerNumber))
    End Function
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objAlarms = New cNetAlarm
        m_intTableCommandID = 02
        m_intTotalTableDataSize = 12
        m_enumTableVersion = TableVersion.AC
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim j As Integer
        Dim IntIndx As Integer = 1
        m_objAlarms.Alarm.Clear()
        ElementConverter(conv_buf, m_objAlarms.Alarm_Info, data_direction, IntIndx, IsBigEndian)
        For j = 0 To 4
            Dim m_shrAlarm As Short
            ElementConverter(conv_buf, m_shrAlarm, data_direction, IntIndx, IsBigEndian)
            m_objAlarms.Alarm.Add(m_shrAlarm)
        Next
        m_objAlarms.SetAlarmID()
    End Sub
End Class
Public Class cEmptyTable
    Inherits cTable
    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)

    End Sub
    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

End Class
Public Class cSignature
    Inherits cEmptyTable
    Protected m_listStrSignature As New List(Of String)
    Protected m_listIntSignature As New List(Of UInteger)
    Protected m_intSignatureValue As UInteger
    Protected m_intIndex As Integer
    Private m_strSignature As String = "EMPTY"
    Protected m_strArrayDateTimeCharReplacment(,) As String = {{":", ""}, {"\", ""}, {" ", "_"}}
    Protected m_boolLog As Boolean = False

    Public Sub New()
        m_intTableCommandID = 4
        m_intTotalTableDataSize = 16
        m_enumTableVersion = TableVersion.A
        LoadMetadata = False
    End Sub
    Public Property Log As Boolean
        Get
            Return m_boolLog
        End Get
        Set(value As Boolean)
            m_boolLog = value
        End Set
    End Property
    Public Overrides Sub CopyData(data_direction As DataDirection)
        m_intIndex = 1
        ElementConverterA(conv_buf, m_intSignatureValue, data_direction, m_intIndex)
        ConvertSignatureValueToString(SignatureType.LastRequestSignature, 0)
        ElementConverterA(conv_buf, m_intSignatureValue, data_direction, m_intIndex)
        ConvertSignatureValueToString(SignatureType.LastRequestSignature, 0)

        ElementConverterA(conv_buf, m_intSignatureValue, data_direction, m_intIndex)
        ConvertSignatureValueToString(SignatureType.LastRequestSignature, 0)

        ElementConverterA(conv_buf, m_intSignatureValue, data_direction, m_intIndex)
        ConvertSignatureValueToString(SignatureType.LastRequestSignature, 0)
    End Sub
    Public ReadOnly Default Property GetSignature(RequestedSignature As SignatureType) As String
        Get
            If Me.m_listStrSignature.Count = 0 Then Return "EMPTY"
            Return Me.m_listStrSignature(RequestedSignature)
        End Get
    End Property
    Public Function ConvertSignatureValueToString(Optional RequestedSignatureType As SignatureType = SignatureType.LastRequestSignature, Optional RequestedSignatureValue As UInteger = 0) As String
        ConvertSignatureValueToString = Nothing
        If RequestedSignatureValue > 0& Then m_intSignatureValue = RequestedSignatureValue
        If m_intSignatureValue = 0& Then
            m_listStrSignature.Add("EMPTY")
            Return m_strSignature
        End If
        m_strSignature = FromDosTimeFormatToTime(m_intSignatureValue, Date_Part.All)
        WriteLoggerFile("cSignature", "ConvertSignatureValueToString", m_intControllerID, 0, "[S I G N A T U R E   R E A D: " & m_intSignatureValue.ToString & "],[S I G N A T U R E   C O N V E R T E D: " & m_strSignature & "]", , Me.m_boolLog)
        m_listIntSignature.Add(m_intSignatureValue)
        TrimDateTime()
        If RequestedSignatureType = SignatureType.LastRequestSignature Then
            m_listStrSignature.Add(m_strSignature)
        Else
            m_listStrSignature(RequestedSignatureType) = m_strSignature
        End If
        Return m_strSignature
    End Function

    Private Sub TrimDateTime()
        For i = 0 To 2

            m_strSignature = m_strSignature.Replace(m_strArrayDateTimeCharReplacment(i, 0), m_strArrayDateTimeCharReplacment(i, 1))
        Next
    End Sub
End Class
Public Class cSwitchesConfirm
    Inherits cEmptyTable
    Public Sub New()
        m_intTableCommandID = &H106
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim IntIndx As Integer = 1
        Dim switchValue As Byte = 1
        ElementConverterA(conv_buf, switchValue, DataDirection.ControllerToProperty, IntIndx)
    End Sub

End Class
Public Class cSwitchesStatus
    Inherits cEmptyTable
    Private switches As New List(Of clsSwitchStruct)
    Private IsSwitchChanged As Boolean = False
    Public Sub New()
        m_intTableCommandID = &H107
    End Sub
    ''' <summary>
    ''' Total switch number. 1 to TotalSwitchNumber
    ''' </summary>
    Public ReadOnly Property TotalSwitchNumber As Integer
        Get
            Return TableSize
        End Get
    End Property
    Public Property SwitchChanged As Boolean
        Get
            Return IsSwitchChanged
        End Get
        Set(value As Boolean)
            IsSwitchChanged = value
        End Set
    End Property
    Public ReadOnly Property SwitchesList As List(Of clsSwitchStruct)
        Get
            Return switches
        End Get
    End Property
    Public Class clsSwitchStruct
        Public Property SwitchNumber As Integer
        Public Property SwitchStatus As SwitchesStatus
        Public Property IsSwitchChange As Boolean
    End Class
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim buff(TotalSwitchNumber) As Byte
        Dim IntIndx As Integer = 1
        ElementConverter(conv_buf, buff, DataDirection.PropertyToController, IntIndx)
        For i = 1 To TotalSwitchNumber ' index is 1 because we dont use the 0 location at the buffer
            Me.switches.Add(New clsSwitchStruct() With {.SwitchNumber = i, .IsSwitchChange = CBool(conv_buf(i) >> 7), .SwitchStatus = conv_buf(i) And &H3})
            If switches(i - 1).IsSwitchChange Then
                SwitchChanged = True
            End If
        Next
    End Sub
End Class
Public Class TempReminder
    Inherits cPlatinumTable
    Public Structure TempReminder_Struct
        Public m_intPrevTarget As Single
        Public m_intCurrentTarget As Single
        Public m_intDay As Short
    End Structure
    Private temp_reminder As TempReminder_Struct
    Public Sub New()
        m_intTableCommandID = &H109
    End Sub
    Public Property Day As Short
        Get
            Return temp_reminder.m_intDay
        End Get
        Set(ByVal value As Short)
            temp_reminder.m_intDay = value
        End Set
    End Property
    Public Property PrevTarget As Single
        Get
            Return TempToView(temp_reminder.m_intPrevTarget, False)
        End Get
        Set(ByVal value As Single)
            temp_reminder.m_intPrevTarget = value
        End Set
    End Property
    Public Property CurrentTarget As Single
        Get
            Return TempToView(temp_reminder.m_intCurrentTarget, False)
        End Get
        Set(ByVal value As Single)
            temp_reminder.m_intCurrentTarget = value
        End Set
    End Property
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ReDim conv_buf(0 To m_intTotalTableDataSize)
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim IntIndx As Integer = 1
        ElementConverterA(conv_buf, temp_reminder.m_intPrevTarget, data_direction, IntIndx)
        ElementConverterA(conv_buf, temp_reminder.m_intCurrentTarget, data_direction, IntIndx)
        ElementConverterA(conv_buf, temp_reminder.m_intDay, data_direction, IntIndx)
    End Sub
End Class
Public Class SystemSecurity
    Inherits cPlatinumTable
    Private m_eSystemUsers As PasswordAuthentication
    Public Sub New()
        m_intTableCommandID = &H10A
        m_eSystemUsers = PasswordAuthentication.E_CUSTOMER
    End Sub
    Public Property SecurityUsers As Byte
        Get
            Return CByte(m_eSystemUsers)
        End Get
        Set(ByVal value As Byte)
            m_eSystemUsers = CType(value, PasswordAuthentication)
        End Set
    End Property
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim IntIndx As Integer = 1
        ElementConverterA(conv_buf, SecurityUsers, data_direction, IntIndx)
    End Sub
End Class

Public Class TablesSignatures
    Inherits cEmptyTable
    Protected m_Signatures() As Byte
    Public Sub New()
        ReDim m_Signatures(0 To m_intTotalTableDataSize)
    End Sub
    Public ReadOnly Property Data As Byte()
        Get
            Return m_Signatures
        End Get
    End Property
End Class
