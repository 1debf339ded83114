Imports System.Windows.Forms
Imports DalnoMex

Partial Public MustInherit Class cTable
    Inherits cUnits
    Implements IDisposable
    Protected Const ATTRIBUTE_SUBHEADER As String = "SubHeader"
    Protected m_enumTableVersion As TableVersion
    Protected conv_buf() As Byte
    Protected m_intTableCommandID As Short
    Protected m_intTotalTableDataSize As Integer
    Protected m_intRecordSize As Long
    Protected m_intTableTotalColumns As Integer
    Protected m_intNumberOFColumnsToDisplay As Integer
    Protected m_intTableTotalRows As Integer
    Protected rows_to_display As Integer
    ''' <summary>
    ''' This is a snapshot of the displayed values, and GeneralValidationOK reverts to it.
    ''' </summary>
    Protected help_array(,) As Object
    Protected m_objCommunicationMessageAssembly As Object
    Protected m_intControllerID As Integer
    Protected date_format As String
    Protected _ShowColumnsHeader As Boolean = True
    Private refresh_flag As Boolean
    Protected m_strTableName As String
    Protected m_strTableLangaugeName As String
    Protected enable_send_to As Boolean
    Protected select_last_row As Boolean
    Protected _IsBigEndian As Boolean
    Protected _RelatedObjects As New List(Of Object)
    ''' <summary>
    ''' The order of these names sets the order of _RelatedObjects.
    ''' </summary>
    Protected m_listStrRelatedObjectsClassName As New List(Of String)
    Protected m_intGrowthDay As Short
    Protected _EventManager As clsEventsManager
    Protected struct_size As Integer
    Protected _BytesToRead As UShort
    Protected m_enumScaleMode As ScaleMode
    Private _SyncLockObj As New Object
    ''' <summary>
    ''' This is this table's own size plus the sizes of its related tables, totalled in
    ''' InitializeTable.
    ''' </summary>
    Private m_intTotalBytesForTable As Integer
    Protected m_boolRefreshTable As Boolean = False
    Protected m_listIntTotalDevicesInGroup As List(Of Integer)
    Protected m_listStrColumnsCaptionsKeys As List(Of String)
    Protected m_boolConvertDataForUpload As Boolean = False
    Protected m_intStartColumnIndexForConvertDataForUpload As Short
    Protected m_intStartRowIndexForConvertDataForUpload As Short
    Protected m_boolReadTableSizeFromController As Boolean = False
    Protected m_intMemoryVersion As Short
    Protected m_drMDTRow As DataRow
    Protected m_drSecondaryMDTRow As DataRow
    Protected m_drMDTQueryResultRows() As DataRow
    Protected m_dtMDTTable As DataTable
    Protected m_dtSecondaryMDTTable As DataTable
    Protected m_dtAttributesTable As DataTable
    Protected m_dsDataForGUI As DataSet
    Protected m_objCellMetaData As New FieldMetaData
    Protected m_listObjCellMetaData As New List(Of FieldMetaData)
    Protected m_objCheckValidationResult As New CheckValidationResult
    Protected m_objNumricMinMaxValue As New NumricMinMaxValueObject

    Protected m_strTableContainerAssembly As String
    Protected m_objTableInitSet As Object
    Private m_objFuncCreateReferenceToTableObject As Func(Of String, cTable)
    Protected m_objFuncGetTableSizeAndVersion As FuncGetTableSizeAndVersion
    Protected m_listObjMTDPropertiesUpdate As New List(Of clsMDTUpdatePropertyCriteria)
    Protected m_objMTDPropertieUpdate As clsMDTUpdatePropertyCriteria
    Protected m_boolVentAndCurtainTableCanOpen As Boolean
    Protected m_listIntTitleRows As New List(Of Integer)
    ''' <summary>
    ''' LoadTableMetadata skips metadata for this command ID.
    ''' </summary>
    Protected DUMMY_COMMAND_ID As Short = 99
    Protected m_objControllerCommandsSet As Xml.Linq.XElement
    Protected m_intTableDelayTime As Integer
    Public FirstLoad As Boolean = True
    Protected m_objSubHeaderAttribute As SubHeaderAttribute
    Protected m_objGetSizeCommand As cCommandSize

    Public MustOverride Sub CopyData(ByVal data_direction As DataDirection)
    Public MustOverride Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
    Public MustOverride Sub SetRowsAndColsNum()
    Public MustOverride Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

    Public WriteOnly Property EventManager() As clsEventsManager
        Set(ByVal value As clsEventsManager)
            _EventManager = value
        End Set
    End Property

    ''' <summary>
    ''' Initialize  M.D.T 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub InitMetaDataObject()
        ' The literal is one double-quote character.
        m_objCellMetaData.FieldName = """"
    End Sub
#Region "Properties"
    ''' <summary>
    ''' Indicates that table is loaded from database (not HIST table)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsHistoryTable As Boolean = False

    Public Property LoadMetadata As Boolean = True

    Sub New(ByVal obj As Object)
        MyBase.New()
    End Sub

    Sub New()
        m_boolRefreshTable = False
        m_dsDataForGUI = New DataSet
    End Sub


    Public Property FuncCreateReferenceToTableObject() As Func(Of String, cTable)
        Get
            Return m_objFuncCreateReferenceToTableObject
        End Get

        Set(ByVal value As Func(Of String, cTable))
            m_objFuncCreateReferenceToTableObject = value
        End Set
    End Property


    Public Property GetTableSizeAndVersion() As FuncGetTableSizeAndVersion
        Get
            Return m_objFuncGetTableSizeAndVersion
        End Get

        Set(ByVal value As FuncGetTableSizeAndVersion)
            m_objFuncGetTableSizeAndVersion = value
        End Set
    End Property

    Public Property TableContainerAssemblyName() As String
        Get
            Return m_strTableContainerAssembly
        End Get
        Set(ByVal value As String)
            m_strTableContainerAssembly = value
        End Set
    End Property

    Public Property MemoryVersion() As Short
        Get
            Return m_intMemoryVersion
        End Get
        Set(ByVal Value As Short)
            m_intMemoryVersion = Value
        End Set
    End Property

    Public Property VentAndCurtainTableCanOpen() As Boolean
        Get
            Return m_boolVentAndCurtainTableCanOpen
        End Get
        Set(ByVal value As Boolean)
            m_boolVentAndCurtainTableCanOpen = value
        End Set
    End Property

    ''' <summary>
    ''' Set/Get data for the GUI objects
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DataForGUI As DataSet
        Get
            Return m_dsDataForGUI
        End Get
        Set(ByVal value As DataSet)
            m_dsDataForGUI = value
        End Set
    End Property


    Public Property ControllerCommandsSet As Xml.Linq.XElement
        Get
            Return m_objControllerCommandsSet
        End Get
        Set(ByVal value As Xml.Linq.XElement)
            If m_objControllerCommandsSet IsNot Nothing Then
                m_objControllerCommandsSet = Nothing
            End If
            ' The table keeps its own deep copy of the element, so later changes to the caller's
            ' element do not reach it.
            m_objControllerCommandsSet = New Xml.Linq.XElement(value)
            Utilities.DisposeObject(value)
        End Set
    End Property
#End Region

    Public Overridable Property MetadataTable As DataTable
        Get
            Return m_dtMDTTable
        End Get
        Set(ByVal value As DataTable)
            m_dtMDTTable = value
        End Set
    End Property

    Public Overridable Property SecondaryMetadataTable As DataTable
        Get
            Return m_dtSecondaryMDTTable
        End Get
        Set(ByVal value As DataTable)
            m_dtSecondaryMDTTable = value
        End Set
    End Property

    Public Overridable Property AttributesTable As DataTable
        Get
            Return m_dtAttributesTable
        End Get
        Set(ByVal value As DataTable)
            m_dtAttributesTable = value
        End Set
    End Property

    Public Overridable ReadOnly Property ReadTableSizeFromController As Boolean
        Get
            Return m_boolReadTableSizeFromController
        End Get
    End Property

    Public ReadOnly Property StartColumnIndexForConvertDataForUpload As Short
        Get
            Return m_intStartColumnIndexForConvertDataForUpload
        End Get
    End Property

    Public ReadOnly Property StartRowIndexForConvertDataForUpload As Short
        Get
            Return m_intStartRowIndexForConvertDataForUpload
        End Get
    End Property

    Public ReadOnly Property ConvertDataForUpload As Boolean
        Get
            Return m_boolConvertDataForUpload
        End Get
    End Property

    Public ReadOnly Property ColumnsCaptionsKeys As List(Of String)
        Get
            Return m_listStrColumnsCaptionsKeys
        End Get
    End Property

    Public ReadOnly Property RefreshTable As Boolean
        Get
            Return m_boolRefreshTable
        End Get
    End Property

    Public Property TotalDevicesInGroup As List(Of Integer)
        Get
            Return m_listIntTotalDevicesInGroup
        End Get
        Set(ByVal value As List(Of Integer))
            ' Nothing or an empty list is ignored and the previous values are kept. Otherwise the
            ' values are copied, not the list reference.
            If value Is Nothing OrElse value.Count = 0 Then Exit Property
            If m_listIntTotalDevicesInGroup Is Nothing Then m_listIntTotalDevicesInGroup = New List(Of Integer)
            m_listIntTotalDevicesInGroup.Clear()
            For intRowIndex As Integer = 0 To value.Count - 1
                m_listIntTotalDevicesInGroup.Add(value(intRowIndex))
            Next
        End Set
    End Property

    Public Overridable ReadOnly Property DownGridProperties As GridProperties
        Get
            Return Nothing
        End Get
    End Property

    Protected ReadOnly Property IsOfflineMode As Boolean
        Get
            ' This requires InitializeTable to have stored a TablesPreferencesInitiator. Nothing
            ' throws NullReferenceException, and any other type throws InvalidCastException.
            Return CType(m_objTableInitSet, TablesPreferencesInitiator).IsOfflineMode
        End Get
    End Property

    Protected ReadOnly Property IsSaveToOffline As Boolean
        Get
            Return CType(m_objTableInitSet, TablesPreferencesInitiator).IsSaveToOffline
        End Get
    End Property

    Public Overridable Property RelatedObjects As List(Of Object)
        Get
            Return _RelatedObjects
        End Get
        Set(ByVal value As List(Of Object))
            _RelatedObjects = value
        End Set
    End Property

    Public ReadOnly Property RelatedObjectsNames As List(Of String)
        Get
            Return m_listStrRelatedObjectsClassName
        End Get
    End Property

    Public Property Table_Version As Integer
        Get
            Return CType(m_enumTableVersion, Integer)
        End Get
        Set(ByVal value As Integer)
            ' Any integer is stored, even one that is not a defined TableVersion value.
            m_enumTableVersion = CType(value, TableVersion)
        End Set
    End Property

    Public Overridable Property TableSize As Integer
        Get
            Return m_intTotalTableDataSize
        End Get
        Set(ByVal value As Integer)
            m_intTotalTableDataSize = value
        End Set
    End Property

    Public Overridable Property TableCmd As Short
        Get
            Return m_intTableCommandID
        End Get
        Set(ByVal intSetTableCmd As Short)
            m_intTableCommandID = intSetTableCmd
        End Set
    End Property

    Public Overridable Property TableName As String
        Get
            Return m_strTableName
        End Get
        Set(ByVal Value As String)
            m_strTableName = value
        End Set
    End Property

    Public Overridable Property TableLangaugeName As String
        Get
            Return m_strTableLangaugeName
        End Get
        Set(ByVal Value As String)
            m_strTableLangaugeName = value
        End Set
    End Property

    Public Overridable ReadOnly Property TableTotalRows As Integer
        Get
            Return m_intTableTotalRows
        End Get
    End Property

    Public Overridable ReadOnly Property TableTotalColumns As Integer
        Get
            Return m_intTableTotalColumns
        End Get
    End Property

    Public Property GrowthDay() As Short
        Get
            Return m_intGrowthDay
        End Get
        Set(ByVal Value As Short)
            m_intGrowthDay = Value
        End Set
    End Property

    Public Property IsBigEndian As Boolean
        Get
            Return _IsBigEndian
        End Get
        Set(ByVal value As Boolean)
            _IsBigEndian = value
        End Set
    End Property

    Public Property ControllerID As Integer
        Get
            Return m_intControllerID
        End Get
        Set(ByVal value As Integer)
            m_intControllerID = value
        End Set
    End Property

    ''' <summary>
    ''' Controller ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DeviceID As Integer
        Get
            Return m_intControllerID
        End Get
        Set(ByVal value As Integer)
            m_intControllerID = value
        End Set
    End Property

    Public ReadOnly Property EnableSendTo As Boolean
        Get
            Return enable_send_to
        End Get
    End Property

    Public ReadOnly Property SelectLastRow As Boolean
        Get
            Return select_last_row
        End Get
    End Property

    Public Property CommunicationMessageAssembly() As Object
        Get
            Return m_objCommunicationMessageAssembly
        End Get
        Set(ByVal Value As Object)
            m_objCommunicationMessageAssembly = Value
        End Set
    End Property

    Public Overridable Property ScaleMode As ScaleMode
        Get
            Return m_enumScaleMode
        End Get
        Set(ByVal value As ScaleMode)
            m_enumScaleMode = value
        End Set
    End Property

    Public Property TableDelayTime As Integer
        Get
            Return m_intTableDelayTime
        End Get
        Set(value As Integer)
            m_intTableDelayTime = value
        End Set
    End Property

    Protected Overridable ReadOnly Property TableClassName As String
        Get
            ' This is the runtime type name, so each subclass is looked up in the metadata under
            ' its own name.
            Return Me.GetType.Name
        End Get
    End Property

    Public Property Signature As Byte?

#Region " Offline  "

    ''' <summary>
    ''' The offline data file path.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property OfflineDataFileName As String
        Get
            ' No separator is inserted between OfflineFolder and the controller ID, so the folder
            ' value must end with one. For example, controller 3 and command 12 give OfflineFolder
            ' & "3\12_data.hex".
            Return String.Format("{0}{1}\{2}_data.hex", modConsts.OfflineFolder, m_intControllerID, m_intTableCommandID)
        End Get
    End Property
    Protected ReadOnly Property OfflineSizeFileName As String
        Get
            ' The size file sits next to the data file and uses the same naming, with the suffix
            ' _size.hex.
            Return String.Format("{0}{1}\{2}_size.hex", modConsts.OfflineFolder, m_intControllerID, m_intTableCommandID)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Names are created in list order, so position i in _RelatedObjects matches position i in the
    ''' names list. A failed creation still adds Nothing, which keeps the positions aligned.
    ''' </summary>
    Protected Sub CreateRelatedObjectsList()
        ' 2017.10.31 - The order of the related objects in the list is very important so please do not change it!!
        If _RelatedObjects Is Nothing Then _RelatedObjects = New List(Of Object)
        For Each Item As String In m_listStrRelatedObjectsClassName
            _RelatedObjects.Add(CreateObjectReference(Item))
        Next
    End Sub

    ''' <summary>
    ''' Initiate an object with a table class name passed as a string
    ''' </summary>
    ''' <param name="TableClassName"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' The function was created in order to to replace this line: CreateObject(Reflection.Assembly.GetExecutingAssembly.FullName,TableClassName )
    ''' New function should contain this line: SolnoLio.cTable.CreateObjectReference(..)
    ''' in order to enable the update of table size and version from the metadata db.
    ''' </remarks>
    Protected Function CreateObjectReference(ByVal TableClassName As String, Optional ByVal AddAsRelaytedTable As Boolean = False, Optional ByVal OverrideTableCmdAndVersion As Boolean = True) As cTable
        Dim objNewTable As cTable = Nothing
        Dim shtTableCmd As Short
        Dim intTableSize As Integer

        Try
            ' The creation delegate must be set before this is called. If it is not, the call
            ' throws, the error is logged and Nothing is returned.
            objNewTable = m_objFuncCreateReferenceToTableObject(TableClassName)
            If objNewTable Is Nothing Then Return Nothing
            'get table cmd and size
            m_objFuncGetTableSizeAndVersion(objNewTable.TableCmd, shtTableCmd, intTableSize)
            ' InitializeTable runs before the size override. The size it takes from the command
            ' XML is then replaced by the looked-up size whenever OverrideTableCmdAndVersion is
            ' True.
            objNewTable.InitializeTable(m_objTableInitSet)

            If OverrideTableCmdAndVersion Then
                objNewTable.TableSize = intTableSize
            End If

            If AddAsRelaytedTable Then
                If _RelatedObjects Is Nothing Then _RelatedObjects = New List(Of Object)
                _RelatedObjects.Add(objNewTable)
            End If

        Catch ex As Exception
            ' Errors after creation are logged, and the partly initialized table is still
            ' returned.
            Utilities.WriteErrorToFile("cTable", "CreateObjectReference", 0, , ex.Message)
        End Try

        Return objNewTable
    End Function

    Protected Sub GetAlarmsPart(ByRef index As Integer, ByRef NetAlarm As cNetAlarm)
        Dim tempValue As Short

        'get alarm info
        Utilities.ElementConverter(conv_buf, NetAlarm.Alarm_Info, numeric, index, IsBigEndian)
        Utilities.WriteLoggerFile("", "", m_intControllerID, , "Alarm Info:" & NetAlarm.Alarm_Info)

        'get alarm list
        NetAlarm.Alarm.Clear()
        ' All five alarm slots are converted whether kept or not, so the caller's index moves by
        ' the same amount however many alarms are set. Zero and negative codes are dropped.
        For i As Integer = 0 To 4
            Utilities.ElementConverter(conv_buf, tempValue, numeric, index, IsBigEndian)
            If tempValue > 0 Then
                NetAlarm.Alarm.Add(tempValue)
            End If
        Next
    End Sub

    ''' <summary>
    ''' IS call from cMainCommnication to read Table  ... 
    ''' </summary>
    ''' <remarks></remarks> 
    Public Overridable Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        '30 May 2012 - Save the table preference object to this class variable
        m_objTableInitSet = TablePreferncesSet
        m_objUnitHolder = m_objTableInitSet

        If m_objTableInitSet IsNot Nothing Then
            SetPreferencesValues(m_objTableInitSet)
        End If

        'Get Table Command from the controller XML file according to the table version 
        GetCommandData()
        m_intTotalBytesForTable = m_intTotalTableDataSize

        'Dispose the related objects list since the function can be called several times
        Utilities.DisposeObject(_RelatedObjects)

        ' Metadata is loaded only for a positive command ID.
        If m_intTableCommandID > 0 Then LoadTableMetadata()


        'Get data from the related classes (if any)
        If (RelatedObjects Is Nothing AndAlso m_listStrRelatedObjectsClassName.Count = 0) OrElse _
            (RelatedObjects IsNot Nothing AndAlso RelatedObjects.Count = 0 AndAlso m_listStrRelatedObjectsClassName.Count = 0) Then
            GoTo FinalLine
        ElseIf m_listStrRelatedObjectsClassName.Count > 0 Then
            Dim intRelatedObjectIndex As Integer

            CreateRelatedObjectsList()
            For intRelatedObjectIndex = 0 To _RelatedObjects.Count - 1
                ' Total bytes is this table's size plus each related table's size, and Nothing
                ' entries are skipped. For example, 120 own bytes with related tables of 40 and 60
                ' bytes gives 220.
                If _RelatedObjects(intRelatedObjectIndex) IsNot Nothing Then m_intTotalBytesForTable += CInt(_RelatedObjects(intRelatedObjectIndex).TableSize)
            Next

            GoTo FinalLine
        End If
        Utilities.DisposeObject(m_listStrRelatedObjectsClassName)
        ' The passed list is copied into a new List, so later changes to the caller's list do not
        ' alter the related tables held here.
        _RelatedObjects = New List(Of Object)(RelatedObjects)


        If _RelatedObjects.Count > 0 Then
            Dim intRelatedObjectIndex As Integer

            For intRelatedObjectIndex = 0 To _RelatedObjects.Count - 1
                If _RelatedObjects(intRelatedObjectIndex) IsNot Nothing Then m_intTotalBytesForTable += CInt(_RelatedObjects(intRelatedObjectIndex).TableSize)
            Next
        End If

FinalLine:
    End Sub

    ''' <summary>
    ''' Initialize  table  command  and table version variable  
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub GetCommandData()
        Dim objControllerCommand As Collections.Generic.IEnumerable(Of Xml.Linq.XElement)
        Dim ex As Exception
        Dim strCmdName As String

        ' Without a command set, the size and version stay as the subclass set them.
        If m_objControllerCommandsSet Is Nothing Then Exit Sub
        Try
            strCmdName = "Command_" & m_intTableCommandID

            objControllerCommand = From el As Xml.Linq.XElement In m_objControllerCommandsSet.Elements Where el.Name = strCmdName Select el

            ' Only the first "Command_<id>" element is used; for command 12 that is "Command_12".
            ' With no match, the size and version keep their current values.
            If objControllerCommand.Count > 0 Then
                ' When the size is read from the controller, the XML size is ignored and only the
                ' version is taken from the XML.
                If Not m_boolReadTableSizeFromController Then m_intTotalTableDataSize = objControllerCommand(0).Elements("Size").Value
                m_enumTableVersion = CInt(objControllerCommand(0).Elements("Version").Value)
            End If
        Catch ex
            Utilities.WriteErrorToFile("Utilities", "GetCommandData", 0, , ex.ToString)
        Finally
            Utilities.DisposeObject(objControllerCommand)
        End Try
    End Sub

    ''' <summary>
    ''' Initialize the main screen variable as pressure temperture rain eatc ... 
    ''' </summary>
    ''' <param name="TablePreferncesSet">A collection of settings from the xml file which contain the application preferences 
    ''' settings such as temperature unit etc.</param>
    ''' <remarks>
    ''' 18 Feb 2012 - function is Overridable to enable changing the preferences for specific tables
    ''' </remarks>
    Protected Overridable Sub SetPreferencesValues(ByVal TablePreferncesSet As Object)
        'reads the fields got from the xml file
        'for each field, find the matching property and sets it
        Dim table_setpref As Reflection.MemberInfo
        Dim tableprop As Reflection.PropertyInfo
        Dim value As Object
        Dim index As Integer


        ' Each preference field or property is matched by name, case-insensitively, to a property
        ' of this table, either directly or with a "GET_" prefix.
        For Each table_setpref In TablePreferncesSet.GetType().GetMembers
            Dim screen_fields = TablePreferncesSet.GetType.GetFields
            Dim tablepropteis = Me.GetType.GetProperties
            For Each tableprop In Me.GetType.GetProperties
                Dim mp As Reflection.MethodInfo = tableprop.GetSetMethod
                'now set the new value
                If tableprop.Name.ToUpper = table_setpref.Name.ToUpper OrElse tableprop.Name.ToUpper = "GET_" & table_setpref.Name.ToUpper Then
                    Try
                        ' Properties marked with SoftCopyAttribute are never filled from
                        ' preferences.
                        If tableprop.GetCustomAttributes(GetType(SoftCopyAttribute), False).Length = 0 Then
                            If table_setpref.GetType().Name = "RuntimePropertyInfo" Then
                                value = (CType(table_setpref, Reflection.PropertyInfo)).GetValue(TablePreferncesSet, Reflection.BindingFlags.GetProperty, Nothing, Nothing, Nothing)
                            Else
                                value = (CType(table_setpref, Reflection.FieldInfo)).GetValue(TablePreferncesSet)
                            End If
                            If value IsNot Nothing Then
                                index = 0
                                If value.GetType.IsArray Then
                                    For i As Integer = 0 To value.length - 1
                                        If value(i) Is Nothing Then index += 1
                                    Next

                                    ' An array whose elements are all Nothing is not transferred.
                                    ' Exit For also stops the search for further matching
                                    ' properties of that preference.
                                    If index = value.length Then
                                        Exit For
                                    End If
                                End If

                                'here we are transferring values 
                                If mp IsNot Nothing Then
                                    mp.Invoke(Me, New Object() {value})
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' A failure on one property is logged, and matching continues with the
                        ' rest.
                        Utilities.WriteErrorToFile("CTable", "SetPreferencesValues", 0, 1, "While try to invoke " & tableprop.Name & " the follow error occurred: " & vbNewLine & ex.ToString)
                    End Try
                End If
            Next
        Next
    End Sub

#Region " Display Data "
    Public Sub UpdateHelpArray(ByVal dg_table As datagridTable)
        Dim row As Integer
        Dim col As Integer

        ' The array is sized from the stored row and column counts, not from dg_table, so
        ' SetRowsAndColsNum must have run first. Zero rows gives an empty array.
        ReDim help_array(m_intTableTotalRows - 1, m_intTableTotalColumns - 1)

        For row = 0 To m_intTableTotalRows - 1
            For col = 0 To m_intTableTotalColumns - 1
                help_array(row, col) = dg_table.Item(row, col)
            Next
        Next

    End Sub

    Public Sub UpdateHelpArray(ByVal table As DataTable)
        Dim row As Integer
        Dim col As Integer

        ReDim help_array(table.Rows.Count - 1, table.Columns.Count - 1)

        For row = 0 To table.Rows.Count - 1
            For col = 0 To table.Columns.Count - 1
                help_array(row, col) = table.Rows(row)(col)
            Next
        Next

    End Sub

    Public Sub UpdateHelpArray(ByVal dgv As DataGridView)
        Dim row As Integer
        Dim col As Integer

        ReDim help_array(dgv.RowCount - 1, dgv.ColumnCount - 1)

        For row = 0 To dgv.RowCount - 1
            For col = 0 To dgv.ColumnCount - 1
                ' DataGridView.Item takes the column first, but help_array stays indexed row
                ' first, like the other overloads.
                help_array(row, col) = dgv.Item(col, row).Value
            Next
        Next

    End Sub

    ''' <summary>
    ''' 18 Feb 2012
    ''' Enable common code for created the table structure (columns / rows)
    ''' It should be abstract if possible
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <remarks></remarks>
    Public Overridable Sub AddRowsAndColumnsToDatatable(ByRef dg_table As datagridTable)
        ' The columns and rows come from the counts set by SetRowsAndColsNum.
        dg_table.AddColumns(m_intTableTotalColumns)
        dg_table.AddRows(m_intTableTotalRows)
    End Sub

    ''' <summary>
    ''' to set the text of the label according to table class data
    ''' it is optional - so it is overridable and not abstract
    ''' </summary>
    ''' <param name="AdditionalControls">The controls collection</param>
    ''' <remarks></remarks>
    Public Overridable Sub Set_LablesAndPanels(ByRef AdditionalControls() As Object)
    End Sub
#End Region

#Region " MetaData Table Handling "

    Public Overridable Function PrepareSecondaryMDT() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Gets the MDT - Metadata Table for this table out of the DB
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Should be abstract, but is overridable to enable backward compatibility</remarks>
    Public Overridable Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        'An abstract version of this function should be created to each class inheriting the cTable class
        'It should use the AddRowToMDTTable for each field for the table
        'Ofcourse the value of SetMDTTable function should be returned
        Return True
    End Function

    Protected Overridable Sub SetCurrentLangStrInListOfValue(ByRef currentRow As DataRow, ByVal langKeyList As String, ByVal NotForMobile As Boolean)
        ' An empty key list leaves the row untouched.
        If langKeyList = "" Then Return ' back to the do function
        Dim indxList As Integer = 0
        Dim listvalue As String = ""

        Dim KeyList() As String = langKeyList.Split(":"c)

        ' Each key gets its position as its value. For example, "Off:On" becomes "Off:0;On:1".
        For Each s As String In KeyList
            listvalue += s
            listvalue += ":"
            listvalue += indxList.ToString
            listvalue += ";"
            indxList += 1
        Next

        listvalue = listvalue.Substring(0, listvalue.Length - 1) 'remove last ";"
        If listvalue Is Nothing Then listvalue = ""
        ' Desktop lists fill both column 33 and column 32, while mobile lists fill only column 32.
        If NotForMobile Then currentRow(33) = listvalue
        currentRow(32) = listvalue
    End Sub

    Public Overridable Sub SetCurrentLangStrInMetaData(ByVal ClientLanguage As Lang)
        If m_dtMDTTable Is Nothing Then Exit Sub
        Dim row As DataRow
        Dim fieldInfoArr As IList(Of String)
        Dim fieldInfo As IList(Of String)
        Dim strValue As String
        Dim indxRow As Integer = 1


        For Each row In m_dtMDTTable.Rows
            fieldInfoArr = row(&H30).ToString.Split(";"c) 'desktop
            fieldInfo = row(&H2F).ToString.Split(";"c)

            ' Each entry looks like "<Tag>text". An entry with no ">" yields an empty tag and is
            ' ignored. A tag with no text after it leaves the column unchanged.
            For Each data As String In fieldInfoArr

                Dim fieldName As String = data.Substring(0, data.IndexOf(">"c) + 1)
                If data.Length > fieldName.Length Then
                    strValue = data.Substring(fieldName.Length)
                    Select Case fieldName
                        Case "<HeaderText>"
                            row(21) = strValue
                        Case "<CaptionText>"
                            row(37) = strValue
                        Case "<ListOfValues>"
                            SetCurrentLangStrInListOfValue(row, strValue, True)
                        Case "<GroupName>"
                            row(40) = strValue
                    End Select
                End If
            Next

            ' Mobile entries are applied after the desktop ones, so a mobile list of values
            ' overwrites column 32 when both are present.
            For Each data As String In fieldInfo ' dsk 
                Dim fieldName As String = data.Substring(0, data.IndexOf(">"c) + 1)
                If data.Length > fieldName.Length Then
                    strValue = data.Substring(fieldName.Length)
                    Select Case fieldName
                        Case "<MobileHeaderText>"
                            row(20) = strValue
                        Case "<MobileCaptionText>"
                            row(36) = strValue
                        Case "<MobileListOfValues>"
                            SetCurrentLangStrInListOfValue(row, strValue, False)
                        Case "<MobileGroupName>"

                    End Select
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Set the column name using the metadata table
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <returns>True if everything was successful, false in case of error(s)</returns>
    ''' <remarks></remarks>
    Public Overridable Function SetMetaDataFieldsNameInDataTable(ByRef dg_table As datagridTable) As Boolean
        Try
            If m_dtMDTTable Is Nothing Then Return False

            ' The screen template comes from column 43 of the first metadata row. An empty
            ' metadata table throws here, and the method returns False.
            Dim metadata_screen_template As MDT_ScreenTemplate = [Enum].Parse(GetType(MDT_ScreenTemplate), m_dtMDTTable.Rows(0).Item(43))
            If metadata_screen_template = MDT_ScreenTemplate.Grid_YX_Screen_Template Then
                For col_index As Integer = 0 To (dg_table.TheDataTable.Columns.Count - 1)
                    ' Grid_YX names each grid column from the metadata row with the same index.
                    ' The grid must not have more columns than there are metadata rows.
                    dg_table.ColumnName(col_index) = m_dtMDTTable.Rows(col_index).Item(12)
                Next
            Else
                ' I add the text header and remove Static lines for fix bugg on client side
                RemoveHeaderLinesFromDataTable(dg_table)

                If dg_table.TheDataTable.Columns.Count > 1 Then
                    RemoveHiddenColumnsFromDatatable(dg_table)
                End If

                ' Column 0 of each grid row takes the FieldName of the metadata row with the same
                ' index. This relies on the grid having at least as many rows as the metadata
                ' after the header lines are removed.
                For row_index As Integer = 0 To m_dtMDTTable.Rows.Count - 1
                    dg_table.Item(row_index, 0) = m_dtMDTTable.Rows(row_index).Item(12)
                    ' The rename happens on the first pass only. After that the column is called
                    ' "key", so the test no longer matches.
                    If dg_table.TheDataTable.Columns(0).ColumnName = "Column1" Then
                        dg_table.TheDataTable.Columns(0).ColumnName = "key"
                        dg_table.TheDataTable.Columns(1).ColumnName = "text"
                    End If
                Next
            End If

            Return True
        Catch ex As Exception
            Dim msg As String = String.Format(" Table Name: [{0}]. Error : {1}", m_strTableName, ex.Message)
            Utilities.WriteErrorToFile("cTable", "SetMetaDataFieldsNameInDataTable", , , msg)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 31 Oct 2012
    ''' Handles the issue of removing lines inside the datagrid with column[0 and 1] as empty or missing from the database
    ''' List<datarow> objRemoveList -  data type need to be changed if I will not use datatable
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <remarks></remarks>
    Private Sub RemoveHeaderLinesFromDataTable(ByRef dg_table As datagridTable)
        Dim objRemoveLinesList As New List(Of DataRow)
        Dim i As Integer
        Dim objDbNull As Object


        ' A row counts as a header line when column 1 is DBNull or empty. Errors are logged per
        ' row, and the scan continues.
        For i = 0 To m_intTableTotalRows - 1
            Try 'the try was added because of an exception that is very hard to reproduce
                objDbNull = dg_table.Item(i, 1)
                If objDbNull Is DBNull.Value Then
                    objRemoveLinesList.Add(dg_table.TheDataTable.Rows(i))
                ElseIf objDbNull = "" Then
                    objRemoveLinesList.Add(dg_table.TheDataTable.Rows(i))
                End If
            Catch ex As Exception
                Utilities.WriteErrorToFile("cTable", "RemoveHeaderLinesFromDataTable-rows", , , ex.Message)
            End Try
        Next

        ' Rows are collected first and removed afterwards, so the row indexes used during the scan
        ' stay valid.
        For i = 0 To objRemoveLinesList.Count - 1
            Try
                dg_table.TheDataTable.Rows.Remove(objRemoveLinesList(i))
            Catch ex As Exception
                Utilities.WriteErrorToFile("cTable", "RemoveHeaderLinesFromDataTable-headers", , , ex.Message)
            End Try
        Next

        ' The row count is reduced by the rows found, not by the rows actually removed. For
        ' example, 10 rows with 2 blank ones leaves 8.
        m_intTableTotalRows = m_intTableTotalRows - objRemoveLinesList.Count
    End Sub

    ''' <summary>
    ''' 04 Dec 2012
    ''' Handles the issue of removing hidden columns from the datatable in order to display on screen
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <remarks></remarks>
    Private Sub RemoveHiddenColumnsFromDatatable(ByRef dg_table As datagridTable)
        Dim intColumnsToRemove As Integer

        intColumnsToRemove = dg_table.TheDataTable.Columns.Count - 1
        ' Index 2 is removed every time because each removal shifts the next column into that
        ' slot. With 5 columns this runs 3 times and leaves columns 0 and 1.
        For i As Integer = 2 To intColumnsToRemove
            dg_table.TheDataTable.Columns.RemoveAt(2)
        Next
    End Sub

    Protected Function CreateTableSecondaryMetadata() As Boolean
        Try
            m_dtSecondaryMDTTable = New DataTable("SecondaryMDT")

            '-----------------------------------
            'create table columns
            '-----------------------------------
            'SecondaryMDTColumn
            For Each FieldName As String In [Enum].GetNames(GetType(SecondaryMDT_COLUMNS))
                m_dtSecondaryMDTTable.Columns.Add(FieldName)
            Next

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "CreateTableSecondaryMetadata", , , ex.Message)
            Return False
        End Try
    End Function

    Protected Function CreateTableAttributes() As Boolean
        Try
            m_dtAttributesTable = New DataTable("Attributes")

            '-----------------------------------
            'create table columns
            '-----------------------------------
            For Each FieldName As String In [Enum].GetNames(GetType(Attributes_COLUMNS))
                m_dtAttributesTable.Columns.Add(FieldName)
            Next

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "CreateTableAttributes", , , ex.Message)
            Return False
        End Try
    End Function

    Public Function LoadTableMetadata() As Boolean
        Try
            ' Nothing is loaded when metadata is turned off, for the dummy command 99, or for
            ' command 0.
            If Not LoadMetadata Or m_intTableCommandID = DUMMY_COMMAND_ID Or m_intTableCommandID = 0 Then 'dummy command
                Return False
            End If

            ' This code change data succructure in order to select only the info relevent to this specific table 
            m_dtMDTTable = m_objTableInitSet.GetMDTByCommandID(TableClassName, m_intTableCommandID)

            If m_dtMDTTable IsNot Nothing Then
                Dim tmpTable As DataTable = m_dtMDTTable.Clone()

                ' DataType can only be changed while the clone holds no rows, which is why the
                ' schema is cloned before the rows are imported. With Int32 the sort is numeric,
                ' so 10 follows 9; as text, "10" would sort before "2".
                tmpTable.Columns("VisibleIndex").DataType = GetType(System.Int32)

                For Each row As DataRow In m_dtMDTTable.Rows
                    tmpTable.ImportRow(row)
                Next

                '   '2. Create a DataView out of the datatable.
                Dim dv As New DataView(tmpTable)

                '   '3. Set the sorting on the dataview.
                dv.Sort = "VisibleIndex ASC"

                '   '4. Assign the internal datatable to the sorted DataView.
                m_dtMDTTable = dv.ToTable
            End If

            ' The secondary and attributes tables are recreated on every load, even when no
            ' metadata was found, so rows added before this call are dropped.
            CreateTableSecondaryMetadata()
            CreateTableAttributes()

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile(Me.GetType.Name, "LoadTableMetadata", m_intControllerID, m_intTableCommandID, "Failed Loading MetaData For Command ====>'" & m_intTableCommandID & "'<====: " & vbNewLine & ex.ToString)
            Return False
        End Try
    End Function

    Protected Sub OrderMDTByColumn(ByVal columnName As String)

        ' Order the Data Table By column 
        Dim dv As New DataView(m_dtMDTTable)
        dv.Sort = columnName
        m_dtMDTTable = dv.ToTable
    End Sub

    Protected Sub UpdateMetadataTableProperty()
        For i As Integer = 0 To m_listObjMTDPropertiesUpdate.Count - 1
            m_objMTDPropertieUpdate = m_listObjMTDPropertiesUpdate.Item(i)
            m_drMDTQueryResultRows = m_dtMDTTable.Select(m_objMTDPropertieUpdate.QueryString)
            If m_drMDTQueryResultRows.Length > 0 Then
                ' Only the first row matching QueryString is updated, and a query with no match is
                ' skipped.
                m_drMDTQueryResultRows(0)(m_objMTDPropertieUpdate.ColumnIndex) = m_objMTDPropertieUpdate.Value
            End If
        Next
    End Sub

    Protected Sub CleanSecondaryMDTTable()
        Try
            m_dtSecondaryMDTTable.Clear()
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "CleanSecondaryMDTTable", , , ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Add row to secondary MDT table
    ''' </summary>
    ''' <param name="FromRow">The row that contain the grid or static field</param>
    ''' <param name="ToRow">The to row that contain grid or static field</param>
    ''' <param name="GroupName">The group name </param>
    ''' <param name="GroupData">The group data</param>
    ''' <param name="ContainerID">The container id</param>
    ''' <remarks>
    ''' From and To row parameters need to be number if numeric field and null in other options
    ''' </remarks>
    Protected Sub AddRowToSecondaryMDTTable(ByVal FromRow As Integer, ByVal ToRow As Integer, Optional ByVal GroupName As String = "", Optional ByVal GroupData As String = "",
                                            Optional ByVal ContainerID As String = "", Optional ByVal ReadonlyColumnName As String = "",
                                            Optional ByVal DisplayFormatColumnName As String = "", Optional ByVal DisplayFormat As String = "",
                                            Optional ByVal IsGroupReadOnly As Boolean = False)

        m_drSecondaryMDTRow = m_dtSecondaryMDTTable.NewRow
        ' SecondaryMDT_COLUMNS values are used as column positions. This only matches
        ' CreateTableSecondaryMetadata when the enum values run 0, 1, 2 and so on in declaration
        ' order.
        m_drSecondaryMDTRow(SecondaryMDT_COLUMNS.FromRow) = FromRow
        m_drSecondaryMDTRow(SecondaryMDT_COLUMNS.ToRow) = ToRow
        m_drSecondaryMDTRow(SecondaryMDT_COLUMNS.GroupName) = GroupName
        m_drSecondaryMDTRow(SecondaryMDT_COLUMNS.GroupData) = GroupData
        m_drSecondaryMDTRow(SecondaryMDT_COLUMNS.ContainerID) = ContainerID
        m_drSecondaryMDTRow(SecondaryMDT_COLUMNS.ReadonlyColumnName) = ReadonlyColumnName
        m_drSecondaryMDTRow(SecondaryMDT_COLUMNS.DisplayFormatColumnName) = DisplayFormatColumnName
        m_drSecondaryMDTRow(SecondaryMDT_COLUMNS.DisplayFormat) = DisplayFormat
        m_drSecondaryMDTRow(SecondaryMDT_COLUMNS.IsGroupReadOnly) = IsGroupReadOnly
        m_dtSecondaryMDTTable.Rows.Add(m_drSecondaryMDTRow)
    End Sub

    Protected Sub AddRowToAttributesTable(ByVal Name As String, ByVal Value As String)
        Dim drRow As DataRow

        drRow = m_dtAttributesTable.NewRow
        ' Attributes columns are addressed by enum name, matching the names given to them in
        ' CreateTableAttributes.
        drRow(CType(Attributes_COLUMNS.Name, Attributes_COLUMNS).ToString) = Name
        drRow(CType(Attributes_COLUMNS.Value, Attributes_COLUMNS).ToString) = Value
        m_dtAttributesTable.Rows.Add(drRow)
    End Sub

    ''' <summary>
    ''' Adds the "Items" to a field in a table of type ComboBox        
    ''' </summary>
    ''' <param name="lstComboitems">The List of items.</param>
    ''' <param name="strFieldname">The String Row Name.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddComboboxToMDTRow(ByVal strFieldname As String, ByVal lstComboitems As IEnumerable)
        Dim combobox_item_value As Object = 0
        Dim rowToEdit As Object = MetadataTable.Select(String.Format("{0}='{1}'", "FieldName", strFieldname)).FirstOrDefault
        Dim strBud As New Text.StringBuilder
        Dim str As Object

        For Each str In lstComboitems
            strBud.AppendFormat("{0}:{1};", str.ToString, combobox_item_value)
            combobox_item_value += 1
        Next
        ' The trailing ";" is dropped. For example, {"Low","High"} becomes "Low:0;High:1".
        strBud.Remove(strBud.Length - 1, 1)
        rowToEdit("ListOfValues") = strBud.ToString
    End Sub

    ''' <summary>
    ''' set string of concatanate strings for multi key (in the languge key section) by parameter
    ''' </summary>
    ''' <param name="LanguageKey"></param>
    ''' <param name="Parameters"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function SetLanguageKey(ByVal LanguageKey As String, ByVal Parameters As List(Of String)) As String
        Dim str As String = LanguageKey

        For Each param As String In Parameters
            ' Each parameter is appended after "||". For example, "KEY" with "a" and "b" gives
            ' "KEY||a||b", and an empty list returns the key unchanged.
            str += String.Format("{0}{1}", "||", param)
        Next

        Return str
    End Function

    Protected Sub AddRowToMDTTable(ByVal FieldName As String, ByVal FromRow As Integer, ByVal ToRow As Integer, ByVal FromColumn As Integer,
                               ByVal ToColumn As Integer, ByVal HeaderText As String, ByVal DisplayFormat As String,
                               ByVal EditFormat As String, ByVal MinValue As Integer, ByVal MaxValue As Integer, ByVal DataType As MDT_DataTypes,
                               ByVal FieldType As MDT_FieldTypes, ByVal UnitType As MDT_UnitTypes, ByVal KeyPadType As String,
                               ByVal KayPadTitle As String, Optional ByVal ListOfValues As String = "", Optional ByVal DefaultValue As String = "",
                               Optional ByVal IsReadOnly As Boolean = False, Optional ByVal IsMandatory As Boolean = True,
                               Optional ByVal CaptionText As String = "", Optional ByVal ParentField As String = "")


    End Sub

    Protected Sub AddRowToMDTTable(ByVal FieldName As String, ByVal FieldRow As Short, ByVal FieldColumn As Short, ByVal HeaderText As String,
                                   ByVal DisplayFormat As String, ByVal EditFormat As String, ByVal MinValue As Integer, ByVal MaxValue As Integer,
                                   ByVal DataType As MDT_DataTypes, ByVal FieldType As MDT_FieldTypes, ByVal UnitType As MDT_UnitTypes,
                                   ByVal KeyPadType As String, ByVal KayPadTitle As String, Optional ByVal ListOfValues As String = "",
                                   Optional ByVal DefaultValue As String = "", Optional ByVal IsReadOnly As Boolean = False, Optional ByVal IsMandatory As Boolean = True,
                                   Optional ByVal CaptionText As String = "", Optional ByVal ParentField As String = "")

        ' Values are written by column position, so the positions must match the loaded metadata
        ' schema.
        m_drMDTRow = m_dtMDTTable.NewRow
        m_drMDTRow(12) = FieldName
        m_drMDTRow(13) = ParentField
        m_drMDTRow(22) = DisplayFormat
        m_drMDTRow(23) = EditFormat
        m_drMDTRow(24) = MinValue
        m_drMDTRow(25) = MaxValue
        m_drMDTRow(26) = DefaultValue
        m_drMDTRow(27) = DataType
        m_drMDTRow(28) = FieldType
        m_drMDTRow(29) = UnitType
        m_drMDTRow(35) = IsMandatory
        m_drMDTRow(30) = KeyPadType
        m_drMDTRow(31) = KayPadTitle
        m_drMDTRow(33) = ListOfValues
        m_drMDTRow(34) = IsReadOnly
        m_drMDTRow(21) = HeaderText
        m_drMDTRow(37) = CaptionText
        m_dtMDTTable.Rows.Add(m_drMDTRow)
    End Sub

    Protected Sub AddRowToMDTTable(ByRef MDTTable As DataTable, ByVal FieldName As String, ByVal FieldRow As Short, ByVal FieldColumn As Short,
                               ByVal HeaderText As String, ByVal DisplayFormat As String, ByVal EditFormat As String, ByVal MinValue As Integer,
                               ByVal MaxValue As Integer, ByVal DataType As MDT_DataTypes, ByVal FieldType As MDT_FieldTypes,
                               ByVal UnitType As MDT_UnitTypes, ByVal KeyPadType As String, ByVal KayPadTitle As String,
                               Optional ByVal ListOfValues As String = "", Optional ByVal DefaultValue As String = "",
                               Optional ByVal IsReadOnly As Boolean = False, Optional ByVal IsMandatory As Boolean = True,
                               Optional ByVal CaptionText As String = "", Optional ByVal ParentField As String = "",
                               Optional ByVal TableTemplate As MDT_TableTemplate = MDT_TableTemplate.Metadata_Table_Template_1)

        ' Just add the row to the MDT; can be filled like : Table template, Lock cell, check max min

        m_drMDTRow = MDTTable.NewRow
        m_drMDTRow(12) = FieldName
        m_drMDTRow(13) = ParentField
        ' In this overload columns 14 to 17 are set to empty strings rather than left unset.
        m_drMDTRow(14) = ""
        m_drMDTRow(15) = ""
        m_drMDTRow(16) = ""
        m_drMDTRow(17) = ""
        m_drMDTRow(22) = DisplayFormat
        m_drMDTRow(23) = EditFormat
        m_drMDTRow(24) = MinValue
        m_drMDTRow(25) = MaxValue
        m_drMDTRow(26) = DefaultValue
        m_drMDTRow(27) = DataType
        m_drMDTRow(28) = FieldType
        m_drMDTRow(29) = UnitType
        m_drMDTRow(35) = IsMandatory
        m_drMDTRow(30) = KeyPadType
        m_drMDTRow(31) = KayPadTitle
        m_drMDTRow(33) = ListOfValues
        m_drMDTRow(34) = IsReadOnly
        m_drMDTRow(21) = HeaderText
        m_drMDTRow(37) = CaptionText
        MDTTable.Rows.Add(m_drMDTRow)

        'Check if table is added to the m_dsDataForGUI
        If Not m_dsDataForGUI.Tables.Contains(MDTTable.TableName) Then
            m_dsDataForGUI.Tables.Add(MDTTable)
        End If
    End Sub

#End Region

#Region "  Table Update Screen  "

    Protected Function CheckDefaultValidation(ByVal value As String) As CheckValidErrorCodes
        ' An empty value is reported before the sign check, so the empty-cell code takes
        ' precedence.
        If value.ToString = "" Then
            m_objCheckValidationResult.ErrorMsg = "COMMON_CheckValidEmptyCell"
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.EmptyCell

            Return m_objCheckValidationResult.ErrorCode
        End If

        If Not Utilities.CheckMinus(value) Then
            m_objCheckValidationResult.ErrorMsg = "COMMON_CheckValidNegetivValue"
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.CheckNegetivValue

            Return m_objCheckValidationResult.ErrorCode
        End If

        m_objCheckValidationResult.ErrorMsg = ""
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.EC_NoError

        Return m_objCheckValidationResult.ErrorCode
    End Function

    ''' <summary>
    ''' Checks the validity of a value before it is sent to the data table for display.
    ''' </summary>
    ''' <param name="value">The value to be checked.</param>
    ''' <param name="row_num">The row offset for the value.</param>
    ''' <param name="col_num">The column offset for the value.</param>
    ''' <returns>A Boolean value true or false if the value is valid of not accordingly.</returns>
    ''' <remarks>Should be Abstract function and not empty override</remarks>
    Public Overridable Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        'An abstract version of this function should be created to each class inheriting the cTable class
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        ' Only the copy receives the new value, so TableDataBeforeChange keeps the old one.
        ' help_array is updated so that a later revert restores this value.
        m_objCheckValidationResult.CheckValidationChanges(row_num)(col_num) = value

        If help_array IsNot Nothing Then
            help_array(row_num, col_num) = value
        End If

        Return m_objCheckValidationResult
    End Function

    Public Overridable Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Checks the validity of data creating an exception, if the data is null or empty. It reverts the data back to the original value.
    ''' </summary>
    ''' <param name="row_num">The row offset for the value.</param>
    ''' <param name="col_num">The column offset for the value.</param>
    ''' <param name="dg_table">The table to perform the check-up.</param>
    ''' <returns>A Boolean variable true or false if OK or not accordingly. </returns>
    ''' <remarks></remarks>
    Public Function GeneralValidationOK(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable) As Boolean
        Dim val As Object

        Try
            val = dg_table.Item(row_num, col_num)
            If IsDBNull(dg_table.Item(row_num, col_num)) Then Throw New Exception
            If dg_table.Item(row_num, col_num).ToString = "" Then Throw New Exception
            ' Values rejected by CheckMinus, and non-numeric values, are sent to the catch like
            ' empty ones.
            If Not Utilities.CheckMinus(val) Or Not IsNumeric(val) Then Throw New Exception

            Return True

        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "GeneralValidationOK", , , ex.Message)
            ' The cell is reset to the snapshot taken by UpdateHelpArray at the same position.
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return False
        End Try
    End Function

    Public Overridable Function LoadSettingValueValidation() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Send read command for getting the table size
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Function GetCommandSize(ByRef Table As cTable) As Boolean
        Try
            ' The size command is created once and then reused for every later size request from
            ' this table.
            If m_objGetSizeCommand Is Nothing Then
                m_objGetSizeCommand = New cCommandSize()
                m_objGetSizeCommand.InitializeTable(m_objTableInitSet)
            End If

            m_objGetSizeCommand.TableCmd = Table.TableCmd
            m_objGetSizeCommand.DeviceID = m_intControllerID 'set into this class that table will read and via the virtual function transmit the data to right controller
            ' Controller IDs above 255 overflow the Byte conversion. The exception is logged, and
            ' the method returns False.
            If m_objGetSizeCommand.ReadData(CType(m_intControllerID, Byte)) Then
                m_objGetSizeCommand.CopyData(DataDirection.Out)
                ' TableSize is written even when the controller reports 0, but a zero size still
                ' returns False.
                Table.TableSize = m_objGetSizeCommand.RequestedTableSize
                If m_objGetSizeCommand.RequestedTableSize = 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Throw New Exception("Read Command " & Table.TableCmd.ToString & " (Table: " & Me.m_intTableCommandID.ToString & ") Size Failed")
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "GetCommandSize", m_intControllerID, m_objGetSizeCommand.TableCmd, ex.ToString)
            Return False
        End Try
    End Function

    Public Overridable Function ReadRelatedTables() As Boolean

        Dim objCmdSize As cCommandSize

        ' Locking on the instance serializes concurrent reads of the same table's related tables.
        SyncLock (Me)
            Dim intIndex As Integer
            Dim ex As Exception

            Dim boolSuccess As Boolean = True 'return value
            Dim intLastCmd As Integer = 0

            If boolSuccess Then
                'loop though all the controllers in the group
                For intIndex = 0 To _RelatedObjects.Count - 1
                    'Wrap up every command with try catch to handle read function in loop
                    Try
                        ' Size reads happen before the data read, so each related table's
                        ' TableSize is current when ReadData uses it.
                        If CType(_RelatedObjects(intIndex), cTable).ReadTableSizeFromController Then
                            If Not CType(_RelatedObjects(intIndex), cTable).GetCommandSize Then Return False
                            If objCmdSize Is Nothing Then
                                objCmdSize = New cCommandSize
                                ' One size command is created from the first size-reading related
                                ' table's preferences and then reused for every later one.
                                objCmdSize.InitializeTable(CType(_RelatedObjects(intIndex), cTable).m_objTableInitSet)
                            End If

                            objCmdSize.TableCmd = CType(_RelatedObjects(intIndex), cTable).TableCmd
                            objCmdSize.DeviceID = m_intControllerID

                            ' When the size read itself fails, the earlier TableSize stays in
                            ' place and the data read still runs.
                            If objCmdSize.ReadData(CType(m_intControllerID, Byte)) Then
                                objCmdSize.CopyData(DataDirection.Out)
                                ' A zero size throws and ends the whole read. Tables earlier in
                                ' the list have already been read and copied, and later ones are
                                ' not read.
                                If objCmdSize.RequestedTableSize = 0 Then
                                    intLastCmd = _RelatedObjects(intIndex).TableCmd
                                    Throw New Exception("Table size 0")
                                Else
                                    _RelatedObjects(intIndex).TableSize = objCmdSize.RequestedTableSize
                                End If
                            End If
                        End If

                        intLastCmd = _RelatedObjects(intIndex).TableCmd
                        ' CType to Byte throws OverflowException for controller IDs above 255. The
                        ' exception is caught below, and the method returns False.
                        boolSuccess = CType(_RelatedObjects(intIndex), cTable).ReadData(CType(m_intControllerID, Byte))
                        If boolSuccess Then
                            CType(_RelatedObjects(intIndex), cTable).CopyData(DataDirection.Out)
                        Else
                            Utilities.WriteErrorToFile("cTable", "ReadRelatedTables", m_intControllerID, intLastCmd, "Failed to read related table " & _RelatedObjects(intIndex).ToString & "(#" & intIndex & " in the list)")
                            Return False
                        End If

                    Catch ex
                        Utilities.WriteErrorToFile("cTable", "ReadRelatedTables", m_intControllerID, intLastCmd, Me.ToString & ":" & ex.ToString)
                        'This table Did not read successfully(actually CoppyData function throws an exception but it is raised by the function ReadData)
                        Return False 'quit reading this object and of course leave the loop
                    End Try
                Next intIndex
            End If

            ' This returns True only when every related table was read and copied, or when there
            ' are none.
            Return True
        End SyncLock
    End Function
#End Region

#Region " Others "

    Public Overridable Sub UpdateVariables(ByRef temp_unit As TempUnits, ByRef weight_unit As WeightUnits,
                                            ByRef pressure_unit As PressureUnits, ByRef capacity_unit As CapcityUnits,
                                            ByRef length_unit As LengthUnits, ByRef speed_unit As SpeedUnits,
                                            ByRef growing_zones As Byte, ByRef weather_station_number As Byte, ByRef rain_unit As RainUnits)
        'this was done because of the flexibility of the BuildCommandVariables function
        'there are cases where a function would need to return extra variables
        'BuildCommandVariables can always check the parameters inside the overload that was called
    End Sub

    'This function was created Because we want to retun extra parameters outside from BuildCommandVariables function
    'One more function that we create so there isn't a real overload for the function
    Public Overridable Sub UpdateVariables(ByRef paramsList As Object())
    End Sub

    Public Overridable Sub UpdateVariables(ByRef param As Byte)

    End Sub

    Public Overridable Sub UpdateVariables(ByRef param As Single)

    End Sub

    Public Overridable Sub UpdateVariables(ByRef VariablesList As List(Of Object))

    End Sub

    Public Overridable Sub Remove_Handler()
        'empty overridable function
        'if functions that use this one appear in child class as New, they will never got called
        'so don't worry on there signature .. this function can be either Public or Private..
        'it is never used
    End Sub

    'Converts the value received by the rain sensor
    Public Function RainToView(ByVal RainData As Single) As String

        ' 255 is shown as a placeholder. Other values are rounded by CInt and used as an index
        ' into LANG_KEY_YES_NO.
        If RainData = 255 Then
            Return "- - -"
        Else
            Return Utilities.LANG_KEY_YES_NO(CInt(RainData))
        End If

    End Function

    ''' <summary>
    ''' Gets the tables name that should be opened for each table
    ''' by the click on the row
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Should be abstract and it is overridable</remarks>
    Public Overridable Function TableMenuCanBeDisplay() As String
        Return Nothing
    End Function

    ''' <summary>
    ''' Extension number in IO table
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' 5 Nov 2012 - function is Overridable to enable overriding the function in the relevant classes
    ''' </remarks>
    Public Overridable Function ExtensionNumber() As Dictionary(Of Integer, String)
        Return Nothing
    End Function

#End Region

#Region "Update Array of Devices' Rows in METADATA"

    ''' <summary>
    ''' This function will remove or add rows from MDT according to IOType that inserted to function.
    ''' </summary>
    ''' <param name="deviceIOType"></param>
    ''' <returns></returns>
    ''' <remarks>This function need implementation for each class.</remarks>
    Protected Overridable Function AddDevicesRowsToMDT(ByVal deviceIOType As TypeOfIO) As Boolean
        Return False
    End Function

    Protected Overridable Function AddDevicesRowsToMDT(ByVal cardKind As CARD_KIND, Optional ByVal virtualCard As CARD_KIND = CARD_KIND.CARD_UNDEFINED) As Boolean
        Return False
    End Function

    Protected Overridable Function RemoveRowMDTByFieldName(ByVal fieldName As String) As Boolean
        Try
            MetadataTable.Rows.Remove(MetadataTable.Select(String.Format("{0}='{1}'", "FieldName", fieldName)).FirstOrDefault)
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "RemoveRowMDTByFieldName", , , String.Format("{0}. The field name is {1}.", ex.Message, fieldName))
            Return False
        End Try
    End Function

    Protected Overridable Function RemoveRowMDTByContainerID(ByVal containerID As String) As Boolean
        Try
            ' Matching rows are collected into an array before any are removed, so the table is
            ' never changed while it is being enumerated. VB string equality treats a Nothing
            ' ContainerID as equal to "", so an empty argument also removes rows that have no
            ' ContainerID.
            Dim drs() As DataRow = (From cid As DataRow In MetadataTable.AsEnumerable() Where cid.Field(Of String)("ContainerID") = containerID Select cid).ToArray()
            For Each dr As DataRow In drs
                MetadataTable.Rows.Remove(dr)
            Next
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "RemoveRowMDTByContainerID", , , ex.Message)
            Return False
        End Try

    End Function

    Protected Overridable Function GetRowMDTByFieldName(ByVal fieldName As String) As DataRow
        Try
            If MetadataTable IsNot Nothing Then
                ' This returns the first matching row, or Nothing when there is no table, no match
                ' or an error.
                Return MetadataTable.Select(String.Format("{0}='{1}'", "FieldName", fieldName)).FirstOrDefault
            End If
            Return Nothing
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "GetRowMDTByFieldName", , , ex.Message)
            Return Nothing
        End Try
    End Function

    Protected Overridable Sub ReorganiseMDT(ByVal TableType As MDT_ScreenTemplate)
        Dim intColIndex As Object = 0
        Dim intRowIndex As Object = 0

        Select Case TableType
            Case MDT_ScreenTemplate.Grid_YX_Screen_Template
                ' Rows are renumbered in their current order. For example, three rows get
                ' positions 0, 1 and 2. Other templates are left unchanged.
                For Each dr As DataRow In MetadataTable.Rows
                    dr("FromCol") = intColIndex
                    dr("ToCol") = intColIndex
                    dr("VisibleIndex") = intColIndex
                    intColIndex += 1
                Next
            Case MDT_ScreenTemplate.Column_X_Screen_Template
                For Each dr As DataRow In MetadataTable.Rows
                    dr("FromRow") = intRowIndex
                    dr("ToRow") = intRowIndex
                    dr("VisibleIndex") = intRowIndex
                    intRowIndex += 1
                Next
        End Select

    End Sub

    Protected Overridable Function TransmitRelatedTable(ByVal RelatedTable As cTable, ByVal Primary As Byte, ByVal Offset As UShort) As Boolean
        Dim result As Boolean = False
        Try
            ' CopyData(In) must run before TransmitData so the structure holds the grid values
            ' being sent.
            RelatedTable.CopyData(DataDirection.In)
            If RelatedTable.TransmitData(Primary, Offset) Then result = True
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "TransmitRelatedTable", m_intControllerID, RelatedTable.m_intTableCommandID, String.Format("Failed to transmit related table '{0}': ", RelatedTable.TableClassName) & ex.Message)
            result = False
        End Try

        Return result
    End Function

#End Region

#Region "Offline"

    ''' <summary>
    ''' Read data from offline file if any and set the data at data_buffer(1) passed byref. 
    ''' </summary>
    ''' <param name="data_buffer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function ReadDataFromOffline(ByRef data_buffer As Byte()) As Boolean
        Try
            If IO.File.Exists(OfflineDataFileName) Then
                Dim data As String = IO.File.ReadAllText(OfflineDataFileName)
                ' data_buffer is replaced only when the file exists and parses. On any failure the
                ' caller's buffer is left as it was.
                data_buffer = Utilities.HexToBytes(data)
                Return True
            Else
                Utilities.WriteErrorToFile("cTable", "ReadFromOffline", m_intControllerID, m_intTableCommandID, "Can't find offline data file.")
                Return False
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "ReadFromOffline", m_intControllerID, m_intTableCommandID, "Failed to read offline table from file: " & ex.Message)
            Return False
        End Try
    End Function
    Protected Function ReadSizeFromOffline(ByRef data_buffer As Byte()) As Boolean
        Try
            If IO.File.Exists(OfflineSizeFileName) Then
                Dim data As String = IO.File.ReadAllText(OfflineSizeFileName)
                data_buffer = Utilities.HexToBytes(data)
                Return True
            Else
                Utilities.WriteErrorToFile("cTable", "ReadFromOffline", m_intControllerID, m_intTableCommandID, "Can't find offline data file.")
                Return False
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "ReadFromOffline", m_intControllerID, m_intTableCommandID, "Failed to read offline table from file: " & ex.Message)
            Return False
        End Try
    End Function

    Protected Function TransmitDataToOffline(ByVal data_buffer As Byte()) As Boolean
        Try
            Dim data As String = Utilities.BytesToHex(data_buffer)
            ' No folder is created here, so the controller's offline folder must already exist. A
            ' missing folder ends in the catch, and the method returns False.
            IO.File.WriteAllText(OfflineDataFileName, data)
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "ReadFromOffline", m_intControllerID, m_intTableCommandID, "Failed to read offline table from file: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Save the read data to an offline file
    ''' </summary>
    ''' <param name="data_buffer"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub SaveDataToOfflineIfRequired(ByVal data_buffer As Byte())
        Try
            ' This saves only when saving is enabled and the session is not already offline, so a
            ' session working from the files does not rewrite them. A failed save is logged and
            ' never fails the read that called it.
            If IsSaveToOffline AndAlso Not IsOfflineMode Then
                Dim data As String = Utilities.BytesToHex(data_buffer)
                Utilities.CreateDirectory(IO.Path.GetDirectoryName(OfflineDataFileName))
                IO.File.WriteAllText(OfflineDataFileName, data)
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "SaveDataToOfflineIfRequired", m_intControllerID, TableCmd, "Failed to save data to offline: " & ex.ToString)
        End Try
    End Sub
    Protected Sub SaveSizeToOfflineIfRequired(ByVal data_buffer As Byte())
        Try
            If IsSaveToOffline AndAlso Not IsOfflineMode Then
                Dim data As String = Utilities.BytesToHex(data_buffer)
                Utilities.CreateDirectory(IO.Path.GetDirectoryName(OfflineSizeFileName))
                IO.File.WriteAllText(OfflineSizeFileName, data)
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "SaveSizeToOfflineIfRequired", m_intControllerID, TableCmd, "Failed to save size to offline: " & ex.ToString)
        End Try
    End Sub

#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Any call after the first does nothing.
        If Not Me.disposedValue Then
            If disposing Then
                Utilities.DisposeObject(_RelatedObjects)

                'Reset _SyncLockObj Value 
                Utilities.DisposeObject(_SyncLockObj)
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Private class"
    Protected Class SubHeaderAttribute
        Public AttributeName As String
        Public SubHeaderOptions As Dictionary(Of String, String)

        Public Sub New(ByVal AttributeName As String, ByVal ListOfValues As String)
            Me.AttributeName = AttributeName

            ' With an empty or Nothing list, SubHeaderOptions stays Nothing.
            If Not String.IsNullOrEmpty(ListOfValues) Then
                SubHeaderOptions = New Dictionary(Of String, String)
                Dim keyValue() As String = ListOfValues.Split(";"c)
                For Each s As String In keyValue
                    Dim kv() As String = s.Split(":"c)
                    ' Options are keyed by value and hold the caption. For example, "Off:0;On:1"
                    ' gives {"0":"Off","1":"On"}. A repeated value makes Dictionary.Add throw, and
                    ' an entry without ":" fails on kv(1).
                    SubHeaderOptions.Add(kv(1), kv(0))
                Next
            End If
        End Sub
    End Class

    Protected Class clsMDTUpdatePropertyCriteria

        ''' <summary>
        ''' Column to update index
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ColumnIndex As Integer

        ''' <summary>
        ''' Condition to update the metadata table row that match to the conditon.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property QueryString As String


        ''' <summary>
        ''' Value to update.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Value As Object

        ''' <summary>
        ''' The MDT_COLUMNS value is stored as its integer position, and that position is used to
        ''' index the metadata row.
        ''' </summary>
        Public Sub New(ByVal ColIndex As MDT_COLUMNS, ByVal ColValue As Object, ByVal Criteria As String)
            ColumnIndex = ColIndex
            Value = ColValue
            QueryString = Criteria
        End Sub

    End Class

#End Region

End Class
