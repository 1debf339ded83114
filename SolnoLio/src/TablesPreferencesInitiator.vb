' Groups unit objects, controller family and level, scale mode, sensor and relay lists, metadata
' tables and callbacks in one object that callers fill in after construction. List-valued setters
' copy what they are given and ignore Nothing, and their getters return Nothing until something is
' assigned. GetMDTByCommandID searches AllTablesMetadata using the current LevelControl and
' ScaleMode, so those values should be set before it is called. Dispose clears the held lists and
' the history-save delegate, and a second call does no further cleanup.
Imports DalnoMex

#Region "Table preferences initiation class"
Public Class TablesPreferencesInitiator
  Implements IDisposable

    Public DeviceID As Integer

#Region "Private construction variables"
  Private m_listAnalogOutputs As List(Of Object)
  Public CapacityUnit As Object
  Public CommunicationMessageAssembly As Object
  Public CurrentUserPassword As Object
  Private m_listEmergencyCardSlotLocation As List(Of Integer)
  Public EventManager As Object
  Public GrowthDay As Object
  Private m_listHumiditySensorsStatus As List(Of EXIST_STATUS)
  Public IsBigEndian As Object
  Public LengthUnit As Object
  Public PressureUnit As Object
  Public RainUnit As Object
  Private m_listRelatedTables As List(Of Object)
  Private m_listRelayStatus As List(Of RelayStatus)
  ''' <summary>
  ''' Used with LevelControl to choose which metadata rows GetMDTByCommandID returns.
  ''' </summary>
  Public ScaleMode As ScaleMode
  Public SetForm As Object
  Public SetTemperature As Object
  Public SpeedUnit As Object
  Public TableCaption As Object
  Public TableName As Object
  Public TableSize As Object
  Public Table_Version As Object
  Public TargetPressure As Object

  Private m_listTemperatureSensors As List(Of Short)
  Public TemperatureUnit As Object
  Public VentMode As Object
  Public WeightUnit As Object

  Public VolumeUnit As Object
  Public ZeroPressure As Object
#End Region

#Region "Public global variables"

  ''' <summary>
  ''' Dispose sets this delegate to Nothing, so it cannot be invoked afterwards.
  ''' </summary>
  Public SaveHistoryTableDatabaseFunction As Action(Of DataTable)
  Public OfflineMode As Boolean
  Public OfflineManager As Object
  Public DeviceManager As Object
  Public MDTTable As DataTable 'Table MetaData table
  Private m_dtAllTablesMDT As DataTable
  Public m_dsDataForGUI As DataSet
  Public m_boolVentAndCurtainTableCanOpen As Boolean
  Public TableContainerAssemblyName As String
  Private m_listRelatedTablesObjectNames As List(Of String)
  Public FuncCreateReferenceToTableObject As Func(Of String, cTable)
  Public GetTableSizeAndVersion As FuncGetTableSizeAndVersion
  Public ControllerFamilyType As ControllerTypeFamily 'Enum ControllerTypeFamily
  ''' <summary>
  ''' Put into the metadata search filter; rows whose LevelControl is '0' match any value.
  ''' </summary>
  Public LevelControl As LevelControl 'Enum LevelControl
  Public ControllerMemoryVersion As Integer
  Public m_objControllerCommandsSet As XElement
  Public IsOfflineMode As Boolean = False
  Public IsSaveToOffline As Boolean = False
  Public ZoneInletOpMode As ZoneInletOperationMode
  Private m_dicDeviceGroups As Dictionary(Of Integer, Dictionary(Of Integer, String))
#End Region

#Region "Constructors"
  ''' <summary>
  ''' Only the communication assembly is stored here; every other member keeps its default until a
  ''' caller assigns it.
  ''' </summary>
  Public Sub New(_objCommincationMessageAssembly As Object)
    CommunicationMessageAssembly = _objCommincationMessageAssembly
  End Sub
#End Region

#Region "Properties"
  Public Property RelatedTablesObjectNames() As List(Of String)
    Get
      If Not m_listRelatedTablesObjectNames Is Nothing Then
        Return m_listRelatedTablesObjectNames
      Else
        Return Nothing
      End If
    End Get
    Set(value As List(Of String))
      ' The incoming list is copied into a new list, so later edits to the caller's list do not
      ' reach this object. Assigning Nothing is ignored and keeps the previous list. The getter
      ' returns the stored list itself, so changes made through it are kept.
      If Not IsNothing(value) Then
        m_listRelatedTablesObjectNames = New List(Of String)
        m_listRelatedTablesObjectNames.AddRange(value.ToArray)
      End If
    End Set
  End Property


  ''' <summary>
  ''' Flag indicating if ventilation table can be opened
  ''' </summary>
  Public Property VentAndCurtainTableCanOpen() As Boolean
    Get

      Return m_boolVentAndCurtainTableCanOpen
    End Get
    Set(ByVal value As Boolean)

      m_boolVentAndCurtainTableCanOpen = value
    End Set
  End Property

  Public Property DataForGUI() As DataSet
    Get
      Return m_dsDataForGUI
    End Get
    Set(value As DataSet)
      m_dsDataForGUI = value
    End Set
  End Property

  Public Property AllTablesMetadata As DataTable
    Get
      Return m_dtAllTablesMDT
    End Get
    Set(value As DataTable)
      m_dtAllTablesMDT = value
    End Set
  End Property

  ''' <summary>
  ''' Wraps the public MDTTable field, so both names refer to the same table, which is separate from
  ''' AllTablesMetadata.
  ''' </summary>
  Public Property MetadataTable As DataTable
    Get
      Return MDTTable
    End Get
    Set(value As DataTable)
      MDTTable = value
    End Set
  End Property

  Public Property AnalogOutputs() As Object()
    Get
      If Not m_listAnalogOutputs Is Nothing Then
        ' The getter returns a new array from ToArray, so writing into the returned array does not
        ' change the stored list.
        Return m_listAnalogOutputs.ToArray

      Else
        Return Nothing
      End If
    End Get

    Set(ByVal value As Object())
      If Not IsNothing(value) Then
        m_listAnalogOutputs = New List(Of Object)
        m_listAnalogOutputs.AddRange(value)
      End If
    End Set
  End Property

  Public Property EmergencyCardSlotLocation() As List(Of Integer)
    Get
      If Not m_listEmergencyCardSlotLocation Is Nothing Then
        Return m_listEmergencyCardSlotLocation
      Else
        Return Nothing
      End If
    End Get
    Set(value As List(Of Integer))
      If Not IsNothing(value) Then
        m_listEmergencyCardSlotLocation = New List(Of Integer)
        m_listEmergencyCardSlotLocation.AddRange(value.ToArray)
      End If
    End Set
  End Property

  Public Property HumiditySensorsStatus() As EXIST_STATUS()
    Get
      If Not m_listHumiditySensorsStatus Is Nothing Then
        Return m_listHumiditySensorsStatus.ToArray()
      Else
        Return Nothing
      End If
    End Get
    Set(value As EXIST_STATUS())
      If Not IsNothing(value) Then
        m_listHumiditySensorsStatus = New List(Of EXIST_STATUS)
        ' Copies each element one at a time into a fresh list, which has the same effect as
        ' AddRange. A null array leaves the current list unchanged.
        For i As Integer = 0 To value.Length - 1
          m_listHumiditySensorsStatus.Add(value(i))
        Next
      End If
    End Set
  End Property

  Public Property RelatedTables As List(Of Object)
    Get
      If Not m_listRelatedTables Is Nothing Then
        Return m_listRelatedTables

      Else
        Return Nothing
      End If
    End Get
    Set(value As List(Of Object))
      If Not IsNothing(value) Then
        m_listRelatedTables = New List(Of Object)
        m_listRelatedTables.AddRange(value.ToArray)
      End If
    End Set
  End Property

  Public Property RelayStatus() As RelayStatus()
    Get
      If Not m_listRelayStatus Is Nothing Then
        ' As with the other array properties, each read returns a new array copy. Before any
        ' assignment it returns Nothing.
        Return m_listRelayStatus.ToArray()
      Else
        Return Nothing
      End If
    End Get
    Set(value As RelayStatus())
      If Not IsNothing(value) Then
        m_listRelayStatus = New List(Of RelayStatus)
        For i As Integer = 0 To value.Length - 1
          m_listRelayStatus.Add(value(i))
        Next
      End If
    End Set
  End Property


  Public Property TemperatureSensors() As List(Of Short)
    Get
      If Not m_listTemperatureSensors Is Nothing Then
        Return m_listTemperatureSensors

      Else
        Return Nothing
      End If
    End Get
    Set(value As List(Of Short))
      If Not IsNothing(value) Then
        m_listTemperatureSensors = New List(Of Short)
        m_listTemperatureSensors.AddRange(value.ToArray)
      End If
    End Set
  End Property

  Public Property ControllerCommandsSet() As XElement
    Get
      Return m_objControllerCommandsSet
    End Get
    Set(value As XElement)
      If Not m_objControllerCommandsSet Is Nothing Then
        m_objControllerCommandsSet = Nothing
      End If

      ' New XElement(value) makes a deep copy, so later edits to the caller's element are not seen
      ' here. The value must not be Nothing, because the copy constructor rejects it.
      m_objControllerCommandsSet = New XElement(value)
    End Set
  End Property

  Public Property DeviceGroups As Dictionary(Of Integer, Dictionary(Of Integer, String))
    Get
      Return m_dicDeviceGroups
    End Get
    Set(value As Dictionary(Of Integer, Dictionary(Of Integer, String)))
      ' The dictionary reference is stored as it is, with no copy, unlike the list properties.
      m_dicDeviceGroups = value
    End Set
  End Property

#End Region

#Region "Public functions"
  ''' <summary>
  ''' Matches rows on CommandName and CommandID, and accepts either the current LevelControl and
  ''' ScaleMode or '0' for each. For example, table "Vent" with command 3 returns rows with
  ''' CommandName 'Vent' and CommandID '3' whose LevelControl and ScaleMode are each either the
  ''' current value or '0'.
  ''' </summary>
  Private Const SEARCH_QUERY As String = "CommandName = '{0}' AND CommandID = '{1}' AND (LevelControl = '{2}' OR LevelControl = '0') AND (ScaleMode = '{3}' OR ScaleMode = '0')"
  Public Function GetMDTByCommandID(tableName As String, commandid As Short) As DataTable
    ' With no metadata loaded the result is Nothing, not an empty table.
    If AllTablesMetadata Is Nothing Then Return Nothing
    Dim _objMDTTable As DataRow()
    _objMDTTable = AllTablesMetadata.Select(String.Format(SEARCH_QUERY, tableName, commandid, LevelControl, ScaleMode))

    ' CopyToDataTable throws on an empty row set, so having no matching rows also returns Nothing.
    ' Any match returns a new table that holds copies of the matching rows.
    If _objMDTTable Is Nothing Or (_objMDTTable.Length = 0) Then Return Nothing
    Return _objMDTTable.CopyToDataTable()

  End Function

#End Region
#Region "Dispose"
  ' IDisposable
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' Runs the cleanup only once; disposedValue stops repeated calls from doing it again.
    If Not Me.disposedValue Then
      ' This branch is empty, so the same cleanup runs whether disposing is True or False.
      If disposing Then
      End If

      ' Clears each slot before dropping the list, so any other holder of this same list sees
      ' empty entries.
      If Not IsNothing(m_listAnalogOutputs) Then
        For i As Integer = 0 To m_listAnalogOutputs.Count - 1
          m_listAnalogOutputs(i) = Nothing
        Next
        m_listAnalogOutputs = Nothing
      End If
      m_listEmergencyCardSlotLocation = Nothing
      m_listHumiditySensorsStatus = Nothing
      If Not IsNothing(m_listRelatedTables) Then
        For i As Integer = 0 To m_listRelatedTables.Count - 1
          m_listRelatedTables(i) = Nothing
        Next
        m_listRelatedTables = Nothing
      End If

      m_listRelayStatus = Nothing
      m_listTemperatureSensors = Nothing
      SaveHistoryTableDatabaseFunction = Nothing


    End If
    ' Set after the cleanup, so any later call skips the block above.
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "
  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(disposing As Boolean) above.
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    ' Dispose has already done the cleanup, so the object is removed from finalization.
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#End Region

End Class
#End Region
