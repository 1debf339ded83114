' Defines irrigation controller tables. Each table sets a command ID and usually a record size in
' its constructor, then creates or sizes its data in InitializeTable after the base call. Where
' CopyData is overridden, it fills fields from conv_buf through ElementConverterA, with one
' counter that starts at 1. StatusBar keeps the latest status values and turns the signature and
' alarm bytes into one-shot change flags by remembering the last value seen. ConfigurationData
' subclasses hold card, device and group lists, which callers fetch through GetConfiguration, and
' TableSize derives the element count from the record size.
Option Explicit On

Imports SolnoLio
Imports DalnoMex

''' <summary>
''' Holds the table as a flat byte array, one byte per position of the table data size, read with
''' command ID 4.
''' </summary>
Public Class IrrigationTablesSignatures
    Inherits TablesSignatures

    Public Sub New()
        m_intTableCommandID = 4
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' ReDim takes an upper bound, so a size of 3 gives indices 0 to 3; CopyData fills only the
        ' first three.
        ReDim m_Signatures(m_intTotalTableDataSize)
    End Sub

    ''' <summary>
    ''' Reads each signature byte in turn into m_Signatures, reading from the controller whatever
    ''' data_direction is passed.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim intCount As Integer = 1
        Array.Clear(m_Signatures, 0, m_intTotalTableDataSize)
        Dim bytSignature As Byte

        ' Nothing in this body changes intCount except the ElementConverterA call, so the loop
        ' moves forward only as that call moves the counter. The counter is 1-based and the slot
        ' is intCount - 1, so counts 1 to 3 fill slots 0 to 2.
        while intCount <= m_intTotalTableDataSize
            ElementConverterA(conv_buf, bytSignature, DataDirection.FromController, intCount)
            m_Signatures(intCount - 1) = bytSignature
        end while
    End Sub

End Class

''' <summary>
''' Reads the controller status record (command 264) and exposes it with helpers for the time parts
''' and for signature and alarm changes.
''' </summary>
Public Class StatusBar
    Inherits cIrrigationTable

    ''' <summary>
    ''' Raw fields in the order CopyData reads them; the wrapper properties of StatusBar read these
    ''' fields directly.
    ''' </summary>
    Private Class StatusBarInfoData
        Public m_intGrowthDay As Integer
        Public m_intTime As Short
        Public m_intAlarmFlag As Byte
        Public m_charHouseMode As Byte
        Public m_boolSignatureHasChanged As Byte
        Public m_boolIsControllerLocked As Boolean
        Public m_intCurrentUser As Byte

        Public property GrowthDay() As Integer
            Get
                Return m_intGrowthDay
            End Get
            Set(value As Integer)
                m_intGrowthDay = value
            End Set
        End Property

        Public ReadOnly Property Time() As String
            Get
                Return FromDosTimeFormatToTime(m_intTime, Date_Part.Time)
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
    ''' Last signature byte seen by SignaturesHasChanged; it starts at 0, so any nonzero first value
    ''' counts as a change.
    ''' </summary>
    Private m_intSignatureReference As Integer = 0

    ''' <summary>
    ''' Last alarm flag seen by AlarmFlagHasChange, starting at 0.
    ''' </summary>
    Private m_intAlarmReference As Integer = 0

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 264
        m_objStatusBarInfoData = New StatusBarInfoData()
        ' Unlike ProgramConfig, InitializeTable here sets no TableSize; this flag is set instead.
        m_boolReadTableSizeFromController = True

    End Sub

    Public ReadOnly Property ControllerReadSignature() As Byte
        Get
            Return m_objStatusBarInfoData.SignatureHasChanged
        End Get
    End Property

    ''' <summary>
    ''' Returns the signature value last taken in by SignaturesHasChanged, not the live byte.
    ''' </summary>
    Public ReadOnly Property RNBLSignature As Integer
        Get
            Return m_intSignatureReference
        End Get
    End Property

    ''' <summary>
    ''' Reading this has a side effect: it stores the new byte as the reference. If the reference is
    ''' 0 and the controller reports 3, the first read returns True and the next returns False until
    ''' the byte differs again. A second caller that reads it will miss a change the first one
    ''' consumed.
    ''' </summary>
    Public ReadOnly Property SignaturesHasChanged() As Boolean
        Get
            If m_intSignatureReference <> m_objStatusBarInfoData.SignatureHasChanged Then
                m_intSignatureReference = m_objStatusBarInfoData.SignatureHasChanged
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Any nonzero alarm flag counts as a siren; the value itself is not checked.
    ''' </summary>
    Public ReadOnly Property IsSiren() As Boolean
        Get
            If m_objStatusBarInfoData.m_intAlarmFlag > 0 Then Return True
            Return False
        End Get
    End Property
    Public ReadOnly Property GrowthDay() As Integer
        Get
            Return m_objStatusBarInfoData.GrowthDay
        End Get
    End Property
    ''' <summary>
    ''' Returns the raw packed time as read, with no formatting, unlike Time.
    ''' </summary>
    Public ReadOnly Property CurrentTime() As Integer
        Get
            Return m_objStatusBarInfoData.m_intTime
        End Get
    End Property
    Public ReadOnly Property Time() As String
        Get
            Return FromDosTimeFormatToTime(m_objStatusBarInfoData.m_intTime, Date_Part.Time)
        End Get
    End Property
    ''' <summary>
    ''' Takes the part before the first colon, so "08:30" gives "08".
    ''' </summary>
    Public ReadOnly Property Hour() As String
        Get
            Return Time.Split(":")(0)
        End Get
    End Property
    ''' <summary>
    ''' If the formatted time has no colon, this returns an empty string instead of indexing past
    ''' the end of the split.
    ''' </summary>
    Public ReadOnly Property Minute() As String
        Get
            Dim arrstrTime As String() = Time().Split(":")
            If arrstrTime.Length = 1 Then
                Return String.Empty
            Else
                Return arrstrTime(1)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Works like SignaturesHasChanged for the alarm flag: the first read after the flag moves from
    ''' 0 to 2 returns True and stores 2.
    ''' </summary>
    Public ReadOnly Property AlarmFlagHasChange() As Boolean
        Get
            If m_objStatusBarInfoData.m_intAlarmFlag <> m_intAlarmReference Then
                m_intAlarmReference = m_objStatusBarInfoData.m_intAlarmFlag
                Return True
            End If
            Return False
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

    ''' <summary>
    ''' Adds nothing to the base initialisation; the table size is left to the base class.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        WriteLoggerFile("StatusBar", "CopyData", 0, 0, "CopyData.", 0, True, False, "", False, False, "", False)
        Dim intCount As Integer = 1
        ' All seven calls share intCount, starting at 1, in the same order as the fields of
        ' StatusBarInfoData.
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_intGrowthDay, DataDirection.FromController, intCount)
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_intTime, DataDirection.FromController, intCount)
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_intAlarmFlag, DataDirection.FromController, intCount)

        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_charHouseMode, DataDirection.FromController, intCount)
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_boolSignatureHasChanged, DataDirection.FromController, intCount)

        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_boolIsControllerLocked, DataDirection.FromController, intCount)
        ElementConverterA(conv_buf, m_objStatusBarInfoData.m_intCurrentUser, DataDirection.FromController, intCount)

    End Sub

End Class

''' <summary>
''' Reads the installation options (command 147): EC and pH switches, temperature unit, volume unit
''' and weather station.
''' </summary>
Public Class ProgramConfig : Inherits cIrrigationTable

    Public Const NMC64_TOTAL_PROGRAM As Integer = 60
    Public Const NMC64_DIGITAL_INPUT As Integer = 4
    Public Const NMC64_REMOTE_DEVICE As Integer = 4
    Public Const NMC64_RELAY_LAYOUT As Integer = 257

    Public Const PLUGS_PER_CARD As Integer = 11
    Public Const MAX_ANALOG_INPUT As Integer = 8
    Public Const MAX_ANALOG_OUTPUT_CARD As Integer = 2


    ''' <summary>
    ''' Stays Nothing until InitializeTable runs, so ConfigData returns Nothing before then.
    ''' </summary>
    Protected m_objInstallationData As cProgramConfigDataIrrigation

    Public Sub New()
        m_intRecordSize = 1
        m_intTableCommandID = 147
    End Sub

    Public ReadOnly Property ConfigData() As cProgramConfigDataIrrigation
        Get
            Return m_objInstallationData
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Built after the base call so MemoryVersion is available; the table size then comes from
        ' this object's DataSize rather than a fixed value.
        m_objInstallationData = New cProgramConfigDataIrrigation(MemoryVersion)
        TableSize = m_objInstallationData.DataSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim intCount As Integer = 1

        ' Five fields read in a fixed order with one counter starting at 1.
        ElementConverterA(conv_buf, m_objInstallationData.Ec_on_off, DataDirection.FromController, intCount)
        ElementConverterA(conv_buf, m_objInstallationData.Ph_on_off, DataDirection.FromController, intCount)
        ElementConverterA(conv_buf, m_objInstallationData.TemperatureUnit, DataDirection.FromController, intCount)
        ElementConverterA(conv_buf, m_objInstallationData.Liter_Gallon, DataDirection.FromController, intCount)
        ElementConverterA(conv_buf, m_objInstallationData.Weather_Station, DataDirection.FromController, intCount)
    End Sub

End Class

''' <summary>
''' Sets the same record size and command ID as ProgramConfig, so it differs from it only in its
''' type.
''' </summary>
Public Class ProgramInstallConfig : Inherits ProgramConfig

    Public Sub New()
        MyBase.New()
        m_intRecordSize = 1
        m_intTableCommandID = 147
    End Sub

End Class

''' <summary>
''' Base for the configuration tables: subclasses create whichever lists they fill, and callers
''' fetch them by ConfigurationType.
''' </summary>
Public Class ConfigurationData : Inherits cEmptyTable
    Public Enum ConfigurationType
        System = 0
        Output = 1
        Input = 2
        GroupDefinition = 3
        ' The names the engine asks for each list by.
        SystemData = System
        OutputDevices = Output
        InputDevices = Input
        AnalogOutputs = Output
    End Enum

    Protected m_intTotalElements As Short


    Public Sub New()
        m_enumTableVersion = TableVersion.None
    End Sub

    Public Overrides Property TableSize As Integer
        Get
            Return m_intTotalTableDataSize
        End Get
        Set(value As Integer)
            m_intTotalTableDataSize = value
            ' VB's / gives a Double, which is rounded when stored in the Short. Size 30 with
            ' records of 6 gives 5; 33 gives 5.5, which rounds to even, giving 6. With a record
            ' size of 0 the count keeps its old value.
            If m_intRecordSize > 0 Then m_intTotalElements = value / m_intRecordSize
        End Set

    End Property
    Protected m_listObjSystemConfigData As CardsConfigData
    Protected m_listObjOutputConfigData As List(Of DeviceConfigData)
    Protected m_listObjInputConfigData As List(Of DeviceConfigData)
    Protected m_listDeviceGroupDefinition As List(Of DeviceGroupDefinition)
    Public ReadOnly Property TotalElements() As Integer
        Get
            Return m_intTotalElements
        End Get
    End Property

    ''' <summary>
    ''' Return the relevant data members according to the type of configuration requested
    ''' </summary>
    ''' <param name="ConfigurationType">One item from the ConfigurationType enumerator</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetConfiguration(ByVal ConfigurationType As ConfigurationType) As Object
        ' Returns Nothing for values outside 0 to 3, and also for any list the subclass never
        ' created. For example, Input on ControllerOutputDeviceMap returns Nothing until
        ' InitializeTable runs.
        Select Case ConfigurationType
            Case ConfigurationData.ConfigurationType.System
                Return m_listObjSystemConfigData
            Case ConfigurationData.ConfigurationType.Output
                Return m_listObjOutputConfigData
            Case ConfigurationData.ConfigurationType.Input
                Return m_listObjInputConfigData
            Case ConfigurationData.ConfigurationType.GroupDefinition
                Return m_listDeviceGroupDefinition

        End Select
        Return Nothing
    End Function

End Class

''' <summary>
''' Card configuration table (command 174); only the system list is created, so other configuration
''' types return Nothing.
''' </summary>
Public Class ControllerSystemConfigurationCommand : Inherits ConfigurationData

    Private m_structCardConfigData As CardAttribute

    Public Sub New()
        m_intTableCommandID = 174
        m_listObjSystemConfigData = New CardsConfigData
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_enumTableVersion = TableVersion.None
        ' The record size is one CardAttribute, so TableSize divides the table into cards.
        m_intRecordSize = [sizeof](m_structCardConfigData)
    End Sub

End Class

''' <summary>
''' Output device map (command 177); ControllerInputDevicesMap reuses it with input settings.
''' </summary>
Public Class ControllerOutputDeviceMap : Inherits ConfigurationData
    Protected m_structDeviceMap As DeviceConfigData
    Protected m_boolForOutput As Boolean = True
    Public Sub New()
        m_intTableCommandID = 177
        m_listObjOutputConfigData = New List(Of DeviceConfigData)

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_listObjInputConfigData = New List(Of DeviceConfigData)

        ' The type-name check keeps the record size of 6 that ControllerInputDevicesMap sets in
        ' its constructor. Renaming that class would let this line overwrite it with the size of
        ' DeviceConfigData.
        If Not Me.GetType().Name = "ControllerInputDevicesMap" Then
            m_intRecordSize = [sizeof](m_structDeviceMap)
        End If
    End Sub

End Class

''' <summary>
''' Input device map: same command ID and lists as the output map, but with 6-byte records and
''' m_boolForOutput cleared.
''' </summary>
Public Class ControllerInputDevicesMap : Inherits ControllerOutputDeviceMap

    Public Sub New()
        MyBase.New()
        m_intRecordSize = 6
        m_boolForOutput = False
    End Sub

End Class

''' <summary>
''' Output device group definitions (command 175); the input subclass changes only the command ID
''' and the direction byte.
''' </summary>
Public Class ControllerOutputDevicesGroupsDefinition : Inherits ConfigurationData

    Protected Const INPUT As Byte = 0
    Protected Const OUTPUT As Byte = 1

    Protected m_StructDeviceMap As DeviceGroupDefinition
    Protected m_intInputOrOutput As Byte

    Public Sub New()
        m_intTableCommandID = 175

        m_listDeviceGroupDefinition = New List(Of DeviceGroupDefinition)
        ' Records are one byte shorter than DeviceGroupDefinition as sized by sizeof.
        m_intRecordSize = [sizeof](m_StructDeviceMap) - 1
        m_intInputOrOutput = OUTPUT
    End Sub

    ''' <summary>
    ''' Ignores the requested type and always returns the group list.
    ''' </summary>
    Public Overrides Function GetConfiguration(ByVal ConfigurationType As ConfigurationData.ConfigurationType) As Object
        Return m_listDeviceGroupDefinition
    End Function

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_enumTableVersion = DalnoMex.TableVersion.None
    End Sub

End Class

Public Class ControllerInputDevicesGroupsDefinition : Inherits ControllerOutputDevicesGroupsDefinition

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 176
        ' Runs after the base constructor, so it replaces OUTPUT (1) with INPUT (0) and command
        ' 175 with 176.
        m_intInputOrOutput = INPUT
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_enumTableVersion = TableVersion.None

    End Sub

End Class
