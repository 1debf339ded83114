' Shows an XML-backed table in a grid and writes grid edits back into the same XML. The rows are
' the child Entity elements under the Entities element of the main Entity, which is the one whose
' name matches TableClassName and whose ID is "0". SetRowsAndColsNum prepares the metadata: it
' drops rows by filter, expands templated fields into numbered rows and builds m_dicNameToOrder.
' ConvertDataFromStructureToDataTable and UpdateStruct then use that dictionary to move values
' between Property "value" attributes and grid cells. On menu list screens each entity is a grid
' row and each metadata row a column; on setpoint screens each metadata row is a grid row with its
' value in column 1.
Option Explicit On

Imports System.Xml.Linq
Imports DalnoMex
Imports System.Xml.XPath
Imports System.Data.DataTable

''' <summary>
''' Converts hour and date unit values between their stored and displayed forms in both directions,
''' and shows device-ID values as group names.
''' </summary>
Public Class cXMLTable
    Inherits cTable

#Region "Data Members,Properties,Initilization"

    Private m_intMenuID As Integer
    Private m_strClassName As String
    ''' <summary>
    ''' Root XML searched by XMLMainEntity; it must be set before any of the lazy entity properties
    ''' are read.
    ''' </summary>
    Protected m_xmlTable As XElement
    Private m_enumScreenTemplate As MDT_ScreenTemplate
    ''' <summary>
    ''' Stays Nothing until a matching Entity is found, so the search is repeated on every read
    ''' until the table is loaded.
    ''' </summary>
    Private m_objXMLMainElement As XElement
    ''' <summary>
    ''' Filled only through XMLRowsEntities, yet many methods read this field directly, so that
    ''' property must have been read first; SetRowsAndColsNum does this through
    ''' NumberOfXMLProperties.
    ''' </summary>
    Private m_objXMLRowsEntities As XElement
    Private m_boolIsOfflineMode As Boolean

    ''' <summary>
    ''' Maps a metadata FieldName, compared case-insensitively, to its zero-based position. That
    ''' position is the grid column on menu list screens and the grid row on setpoint screens.
    ''' </summary>
    Protected m_dicNameToOrder As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Property names whose comma-separated value is spread over several numbered "Template_n"
    ''' metadata rows.
    ''' </summary>
    Protected m_lstTemplatedAttributes As List(Of String)
    ''' <summary>
    ''' Property names whose numeric value is a device ID, displayed as a device group name instead
    ''' of a number.
    ''' </summary>
    Protected m_lstDeviceIDFields As List(Of String)
    ''' <summary>
    ''' Unit type of each metadata row, kept in row order so it can be indexed by the same position
    ''' as m_dicNameToOrder.
    ''' </summary>
    Protected m_lstUnitTypes As List(Of MDT_UnitTypes)
    ''' <summary>
    ''' Filter property name mapped to its value in the first row entity; also picks the sub header
    ''' text.
    ''' </summary>
    Protected m_dicFilters As Dictionary(Of String, String)
    Protected m_lstTablesWithDeviceNumber As List(Of String)
    Protected m_lstTablesWithDeviceNameFormat As List(Of String)

    Public Sub New(ByVal _MenuID As Integer,
                   ByVal _TableCommandID As Integer,
                   ByVal _TableClassName As String, ByVal _IsOfflineMode As Boolean)
        MyBase.New()
        m_intMenuID = _MenuID 'Unique ID for menu
        ' CShort throws OverflowException for a command ID outside the Short range.
        m_intTableCommandID = CShort(_TableCommandID)  ' for all XML tables
        m_strClassName = _TableClassName
        m_boolIsOfflineMode = _IsOfflineMode

        ' For these tables, a device group name is cut at " Close" before the device number is
        ' appended.
        m_lstTablesWithDeviceNameFormat = New List(Of String) From
            {
                "CurtainsSetup",
                "SensorDef"
        }

        ' For these tables, the device column shows the bare group name with no device number
        ' appended.
        m_lstTablesWithDeviceNumber = New List(Of String) From
            {
                "DigitalInputLayout",
                "AnalogOutputLayout",
                "AnalogSensorsLayout"
        }

    End Sub

    Public Property MenuID() As Integer
        Get
            Return m_intMenuID
        End Get
        Set(ByVal value As Integer)
            m_intMenuID = value
        End Set
    End Property

    ''' <summary>
    ''' Parsed by enum name from the first metadata row and cached. The cache counts as empty while
    ''' it holds the enum's zero value, so a template equal to that value is parsed again on every
    ''' read. It throws if the metadata table has no rows.
    ''' </summary>
    Protected ReadOnly Property ScreenTemplate() As MDT_ScreenTemplate
        Get
            If m_enumScreenTemplate = Nothing Then
                m_enumScreenTemplate = CType([Enum].Parse(GetType(MDT_ScreenTemplate), CStr(m_dtMDTTable.Rows(0)(43))), MDT_ScreenTemplate)
            End If
            Return m_enumScreenTemplate
        End Get
    End Property

    ''' <summary>
    ''' Returns the first Entity anywhere under m_xmlTable whose name attribute equals
    ''' TableClassName and whose ID attribute is "0". Each Entity scanned before the match must
    ''' carry both attributes, because .Value is read on each one.
    ''' </summary>
    Protected ReadOnly Property XMLMainEntity() As XElement
        Get
            If m_objXMLMainElement Is Nothing Then
                'it may returns nothing at time the table isn't loaded yet.
                Dim objEntity As XElement = (From el In m_xmlTable.Descendants(XName.Get("Entity", ""))
                                             Where el.Attribute("name").Value = TableClassName AndAlso el.Attribute("ID").Value = "0"
                                         Select el).FirstOrDefault()
                If objEntity IsNot Nothing Then
                    m_objXMLMainElement = objEntity
                End If
            End If
            Return m_objXMLMainElement
        End Get
    End Property

    ''' <summary>
    ''' Cached Entities child of the main entity; it stays Nothing while the main entity is missing.
    ''' </summary>
    Protected ReadOnly Property XMLRowsEntities() As XElement
        Get
            If m_objXMLRowsEntities Is Nothing Then
                If XMLMainEntity IsNot Nothing Then
                    m_objXMLRowsEntities = XMLMainEntity.Element("Entities")
                End If
            End If
            Return m_objXMLRowsEntities
        End Get
    End Property

    ''' <summary>
    ''' Counts Property descendants of the first row entity only. It throws
    ''' InvalidOperationException when no row Entity exists.
    ''' </summary>
    Protected ReadOnly Property NumberOfXMLProperties() As Integer
        Get
            Return (From c In XMLRowsEntities.Descendants("Entity").First.Descendants("Property")).Count()
        End Get
    End Property

    ''' <summary>
    ''' Descendants also counts Entity elements nested at any depth, not only the direct children.
    ''' </summary>
    Protected ReadOnly Property NumberOfXMLEntities() As Integer
        Get
            Return (From c In XMLRowsEntities.Descendants("Entity")).Count
        End Get
    End Property

    Protected Overrides ReadOnly Property TableClassName() As String
        Get
            Return m_strClassName
        End Get
    End Property

#End Region

#Region "Overrides Functions"

    ''' <summary>
    ''' Fills dg_table from the row entities. In a menu list, each entity advances table_row_num and
    ''' each property lands in its mapped column. In a setpoint screen, each property lands in its
    ''' mapped row at column 1, so several entities write to the same cells. Only
    ''' KeyNotFoundException is caught and logged; other errors, such as a non-numeric device ID,
    ''' reach the caller.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim table_row_num As Integer = 0

        SetDateFormat(SelectedLanguage)


        ' The path climbs to the main entity and back down, so it selects only direct Entity
        ' children of Entities, unlike the Descendants calls elsewhere.
        Dim xmlData = m_objXMLRowsEntities.XPathSelectElements("../Entities/Entity").ToArray()
        For ixmlRowEntity = 0 To xmlData.Count - 1
            Dim xmlRowEntity As XElement = xmlData(ixmlRowEntity)

            If ScreenTemplate = MDT_ScreenTemplate.MenuListTemplate Then

                ' Only Property elements inside a direct Properties child are read here; the
                ' setpoint branch takes Property elements at any depth.
                Dim xmlrowEntityProps = xmlRowEntity.XPathSelectElements("Properties/Property").ToArray()
                For ixmlrowEntityProps = 0 To xmlrowEntityProps.Count - 1

                    Dim xmlrowEntityProp = xmlrowEntityProps(ixmlrowEntityProps)
                    Try

                        Dim strPropName As Object = xmlrowEntityProp.Attribute("name").Value

                        ' A templated value is split across numbered fields. For table "T" and
                        ' property "Speed" with value "5,10,15", the values go to the columns of
                        ' T_SpeedTemplate_1, T_SpeedTemplate_2 and T_SpeedTemplate_3. Values with
                        ' no matching field are dropped.
                        If m_lstTemplatedAttributes.Contains(strPropName) Then
                            Dim strArr() As String = xmlrowEntityProp.Attribute("value").Value.Split(","c)
                            For iv = 0 To strArr.Length - 1
                                Dim strFieldtoFind = String.Format("{0}_{1}Template_{2}", TableClassName, strPropName, iv + 1)
                                If m_dicNameToOrder.ContainsKey(strFieldtoFind) Then
                                    dg_table.AddData(strArr(iv), table_row_num, m_dicNameToOrder(strFieldtoFind))
                                End If
                            Next
                        Else
                            If m_lstDeviceIDFields.Contains(strPropName) Then
                                ConvertDeviceIdToDisplayData(xmlrowEntityProp, CStr(strPropName), table_row_num, dg_table, SelectedLanguage)
                            Else
                                ' A plain property maps to the key "TableClassName_name";
                                ' properties with no metadata row are skipped rather than
                                ' reported.
                                Dim strField = String.Format("{0}_{1}", TableClassName, strPropName)
                                If m_dicNameToOrder.ContainsKey(strField) Then
                                    Dim strFieldIndex As Integer = m_dicNameToOrder(strField)
                                    Dim objData = ConvertNumericFieldValueToString(xmlrowEntityProp.Attribute("name").Value,
                                                                                   xmlrowEntityProp.Attribute("value").Value,
                                                                                   SelectedLanguage, strFieldIndex)
                                    dg_table.AddData(objData, table_row_num, strFieldIndex)
                                End If
                            End If
                        End If

                    Catch ex As KeyNotFoundException
                        ' The error is logged with the property name and then rethrown, so the
                        ' whole conversion stops at the first unmatched lookup.
                        WriteErrorToFile("cXMLTable", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), 0,
                            String.Format("Table '{0}' - No matching MDT fieldname for data property '{1}'", TableClassName, xmlrowEntityProp.Attribute("name").Value), 0, False)
                        Throw
                    End Try

                Next

                ' The row counter advances for every entity, even one whose properties matched
                ' nothing, so grid rows stay aligned with entity order.
                table_row_num += 1

            ElseIf ScreenTemplate = MDT_ScreenTemplate.SetPointTemplate Then

                For Each xmlFields As XElement In xmlRowEntity.Descendants("Property")
                    Try
                        If m_lstTemplatedAttributes.Contains(xmlFields.Attribute("name").Value) Then

                            Dim strArr() As String = xmlFields.Attribute("value").Value.Split(","c)

                            For iv = 0 To strArr.Length - 1
                                Dim objFieldToFind = String.Format("{0}_{1}Template_{2}", TableClassName, xmlFields.Attribute("name").Value, iv + 1)
                                If m_dicNameToOrder.ContainsKey(objFieldToFind) Then
                                    ' Setpoint layout: the field's position is the grid row, and
                                    ' column 1 holds the value.
                                    dg_table.AddData(strArr(iv), m_dicNameToOrder(objFieldToFind), 1)
                                End If

                            Next
                        Else
                            Dim objFieldToFind = String.Format("{0}_{1}", TableClassName, xmlFields.Attribute("name").Value)
                            If m_dicNameToOrder.ContainsKey(objFieldToFind) Then
                                Dim intFieldIndex As Integer = m_dicNameToOrder(objFieldToFind)
                                ' The unit type is looked up by the same position, because
                                ' m_lstUnitTypes follows metadata row order.
                                dg_table.AddData(ParseXMLValueToView(xmlFields.Attribute("value").Value, m_lstUnitTypes(intFieldIndex)), intFieldIndex, 1)
                            End If
                        End If
                    Catch ex As KeyNotFoundException
                        WriteErrorToFile("cXMLTable", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), 0,
                            String.Format("Table '{0}' - No matching MDT fieldname for data property '{1}'", TableClassName, xmlFields.Attribute("name").Value), 0, False)
                        Throw
                    End Try

                Next
            End If
        Next

        ' Runs after the data so the sub header reflects the filters read during
        ' SetRowsAndColsNum.
        ResetAndApplySubHeaderIfNeeded(SelectedLanguage)

    End Sub
    ''' <summary>
    ''' Writes a device-ID property to its column. Zero becomes "NONE_KEY"; any other ID becomes the
    ''' group name found in m_objTableInitSet.DeviceGroups by IOType and then GroupID. Those members
    ''' and DeviceNumber are read from the DeviceID structure after its DeviceID member is set.
    ''' </summary>
    Private Sub ConvertDeviceIdToDisplayData(ByVal propName As XElement, ByVal propActualName As String, ByVal rowIndex As Integer, ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim datDevice As DeviceID
        ' This conversion sits outside the Try, so a non-numeric value throws to the caller
        ' instead of being logged here.
        datDevice.DeviceID = Convert.ToInt32(propName.Attribute("value").Value)
        Dim objField = String.Format("{0}_{1}", TableClassName, propActualName)
        Try
            If m_dicNameToOrder.ContainsKey(objField) Then
                If datDevice.DeviceID = 0 Then
                    dg_table.AddData("NONE_KEY", rowIndex, m_dicNameToOrder(objField), SelectedLanguage)
                    If TableClassName = "RelayLayout" Then
                        ' RelayLayout also fills its "_Number" column. A missing key there throws
                        ' inside the Try and is only logged.
                        dg_table.AddData(datDevice.DeviceNumber, rowIndex, m_dicNameToOrder(String.Format("{0}_Number", TableClassName)))
                    End If
                Else
                    If m_objTableInitSet.DeviceGroups.ContainsKey(CInt(datDevice.IOType)) Then

                        If m_objTableInitSet.DeviceGroups(CInt(datDevice.IOType)).ContainsKey(CInt(datDevice.GroupID)) Then

                            Dim strGroupName = m_objTableInitSet.DeviceGroups(CInt(datDevice.IOType))(datDevice.GroupID)
                            If TableClassName = "RelayLayout" Then
                                dg_table.AddData(datDevice.DeviceNumber, rowIndex, m_dicNameToOrder(String.Format("{0}_Number", TableClassName)))
                            ElseIf Not m_lstTablesWithDeviceNumber.Contains(TableClassName) Then
                                If m_lstTablesWithDeviceNameFormat.Contains(TableClassName) Then
                                    ' This cuts at " Close". For example,
                                    ' "Curtain Close" becomes "Curtain", and device number 3 then
                                    ' gives "Curtain 3".
                                    If strGroupName.IndexOf(" Close", StringComparison.Ordinal) > -1 Then
                                        strGroupName = strGroupName.Substring(0, strGroupName.IndexOf(" Close", StringComparison.Ordinal))
                                    End If
                                End If

                                If datDevice.DeviceNumber > 0 Then
                                    Dim strValue As String = datDevice.DeviceNumber.ToString()
                                    strGroupName = String.Format("{0} {1}", strGroupName, strValue)
                                End If
                            End If
                            dg_table.AddData(strGroupName, rowIndex, m_dicNameToOrder(objField), SelectedLanguage)


                        Else
                            ' An unknown group or IOType throws only to reach the Catch below,
                            ' which logs it and leaves the cell unset.
                            Throw New Exception(String.Format("cXMLTable: IOType '{0}' does not support group ID '{1}'.", Integer.Parse(CStr(datDevice.IOType)), datDevice.GroupID))
                        End If

                    Else
                        Throw New Exception(String.Format("cXMLTable: IOType '{0}' is not supported", datDevice.IOType))
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so one bad device ID does not stop the remaining
            ' rows.
            WriteErrorToFile("cXMLTable", "ConvertDeviceIdToDisplayData", 0, 0, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Special cases by table and property name. Two enum-coded properties show the member name;
    ''' Enum.Parse also accepts the numeric text and gives the name, or the number itself if it is
    ''' undefined. An alarm ID shows its message, falling back to the raw number when the message is
    ''' empty. Every other value goes through ParseXMLValueToView.
    ''' </summary>
    Private Function ConvertNumericFieldValueToString(ByVal PropertyName As String, ByVal PropertyValue As String, ByVal SelectedLanguage As Lang, ByVal ValueIndex As Integer) As String
        Dim returnString As String = Nothing
        Select Case TableClassName
            Case "AnalogSensorsLayout"
                Select Case PropertyName
                    Case "InsideOutside"
                        returnString = [Enum].Parse(GetType(AnalogSensorsFunction), PropertyValue).ToString()
                End Select
            Case "HistoryEvent"
                Select Case PropertyName
                    Case "EventID"
                        returnString = [Enum].Parse(GetType(HistoryEventsEvent), PropertyValue).ToString()
                End Select
            Case "HistoryAlarm"
                Select Case PropertyName
                    Case "AlarmID"
                        Dim strValue = Utilities.GetAlarmMessage(CInt(PropertyValue))
                        returnString = CStr(IIf(strValue = String.Empty, PropertyValue, strValue))
                End Select
        End Select

        ' In VB a string equal to Nothing also matches an empty string, so an empty special-case
        ' result falls back to the generic conversion as well.
        If returnString = Nothing Then
            returnString = ParseXMLValueToView(PropertyValue, m_lstUnitTypes(ValueIndex))
        End If

        Return returnString
    End Function

    ''' <summary>
    ''' Sets the inherited date_format composite string: year first for Russian, two-digit
    ''' month/day/year otherwise.
    ''' </summary>
    Public Sub SetDateFormat(ByVal SelectedLanguage As Lang)
        If SelectedLanguage = Lang.RUSSIAN Then
            date_format = "{0:yyyy-M-dd}" ' different date format for RU
        Else
            date_format = "{0:MM/dd/yy}"
        End If
    End Sub

    ''' <summary>
    ''' UT_HOUR goes through FromNumToTime. For UT_DATE_YMD, "0" shows as "- - -"; any other value
    ''' must fit an unsigned 16-bit number for CUShort, and is read as a DOS-format date and shown
    ''' in the current culture's date form. Other units pass through unchanged.
    ''' </summary>
    Private Function ParseXMLValueToView(ByVal XMLValue As String, ByVal UnitType As MDT_UnitTypes) As String
        Dim viewValue As String = XMLValue

        Select Case UnitType
            Case MDT_UnitTypes.UT_HOUR
                viewValue = CStr(FromNumToTime(XMLValue))

            Case MDT_UnitTypes.UT_DATE_YMD
                If XMLValue = "0" Then
                    viewValue = "- - -"
                Else
                    Dim XMLValueUshort As UInt16 = CUShort(XMLValue)
                    Dim myDate As Date = Utilities.FromIntToDate_DosFormat(XMLValueUshort)
                    XMLValue = CStr(XMLValueUshort)
                    viewValue = myDate.ToString()
                End If

        End Select

        Return viewValue
    End Function
    ''' <summary>
    ''' Reverses ParseXMLValueToView: hour text goes through FromTimeToNum, and date text is read
    ''' with CDate in the current culture and packed through Convert_Date_To_Unsign. Commas are then
    ''' removed from every result, so "1,234" becomes "1234".
    ''' </summary>
    Private Function ParseViewValueToXmlValue(viewValue As String, UnitType As MDT_UnitTypes) As String
        Dim XMLValue As String = viewValue

        Select Case UnitType
            Case MDT_UnitTypes.UT_HOUR
                XMLValue = CStr(FromTimeToNum(viewValue))

            Case MDT_UnitTypes.UT_DATE_YMD
                Dim viewDate As DateTime = CDate(viewValue)
                Dim Xvalue As Short = Convert_Date_To_Unsign(viewDate)
                viewValue = CStr(viewDate)
                XMLValue = CStr(Xvalue)

        End Select

        Return XMLValue.Replace(",", String.Empty)
    End Function
    ''' <summary>
    ''' The order of these steps matters. Filters remove metadata rows first, templates then expand
    ''' what remains, and only afterwards is the order dictionary built, so its positions match the
    ''' final layout. Reading NumberOfXMLProperties also fills the XMLRowsEntities cache that the
    ''' later steps read through the field.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        If NumberOfXMLProperties = 0 Then
            Throw New Exception($"No properties found for table '{TableClassName}'.")
        End If

        ReadFiltersAndAttributes() 'get the filters for the sub header table. need to call before applying templates

        ApplyMDTTemplates() 'get the atributes we need to apply to MDT "modify table" before showing data converted to view

        PrepareOrderDictionary()

        If MDT_ScreenTemplate.MenuListTemplate = ScreenTemplate Then
            ' Menu list: one grid row per entity and one column per metadata row. Setpoint: one
            ' grid row per metadata row, with two columns.
            m_intTableTotalRows = NumberOfXMLEntities
            m_intTableTotalColumns = m_dtMDTTable.Rows.Count
        Else
            m_intTableTotalRows = m_dtMDTTable.Rows.Count
            m_intTableTotalColumns = 2
        End If
    End Sub

    ''' <summary>
    ''' Runs again whenever the dictionary is empty, including when an earlier run found no filter
    ''' values.
    ''' </summary>
    Protected Sub ReadFiltersAndAttributes()
        If Not (m_dicFilters Is Nothing OrElse m_dicFilters.Count = 0) Then
            ' don't read the attributes more than once per table instance.
            Exit Sub
        End If

        ' Each filter row (IsFilter = 'TRUE') takes its value from the first row entity and is
        ' then removed from the metadata. The row whose Template contains the SubHeaderTemplate
        ' name becomes m_objSubHeaderAttribute and is removed too.
        m_dicFilters = New Dictionary(Of String, String)


        Dim drFilters As DataRow() = MetadataTable.Select(String.Format("{0} = 'TRUE'", "IsFilter"))

        'find the one with the sub header attribute
        Dim drSubheader = MetadataTable.Select($"{MDT_COLUMNS.Template} like '%{MDT_ScreenTemplate.SubHeaderTemplate.ToString}%'").FirstOrDefault()
        If drSubheader IsNot Nothing Then
            m_objSubHeaderAttribute = New SubHeaderAttribute(
              CStr(drSubheader("FieldName").Replace($"{TableClassName}_", String.Empty)),
              CStr(drSubheader(DB_MDT_COLUMNS.SubHeaderOptions)))
        End If

        For Each objFilter As DataRow In drFilters
            Try
                ' The property name is the FieldName without its "TableClassName_" prefix, so
                ' "T_Mode" looks up Mode.
                Dim PropertyName As String = CStr(objFilter("FieldName").Replace(($"{TableClassName}_"), String.Empty))
                Dim PropertyValue As String = GetFirstPropertyValue(PropertyName.ToString())

                If Not String.IsNullOrEmpty(PropertyValue) Then
                    m_dicFilters.Add(PropertyName, PropertyValue)
                End If
            Catch ex As Exception
                WriteErrorToFile("cXMLTable", "ReadFiltersAndAttributes", CByte(m_intControllerID), 0,
                                 $"Failed loading filter of mdt row '{objFilter("FieldName")}': " & ex.ToString)
            End Try
            ' The filter row is removed even when its value was empty or failed to load.
            MetadataTable.Rows.Remove(objFilter)
        Next

        ' The row-state check avoids a second removal when the sub header row was also a filter
        ' row and was already removed above.
        If drSubheader IsNot Nothing AndAlso drSubheader.RowState <> DataRowState.Deleted AndAlso drSubheader.RowState <> DataRowState.Detached Then
            MetadataTable.Rows.Remove(drSubheader)
        End If

        ' Drops every metadata row whose Filters XML names a stored filter but does not list its
        ' value. With Mode = "2", a row with <f><Mode>1;3</Mode></f> is dropped, while
        ' <f><Mode>2;3</Mode></f> is kept.
        If m_dicFilters.Count > 0 Then
            Dim lstMDTFiltersToRemove As New List(Of DataRow)

            For mdtRowIndex = 0 To MetadataTable.Rows.Count - 1
                Dim objMDTRow As DataRow = MetadataTable.Rows(mdtRowIndex)

                Dim strFilters As String = CStr(objMDTRow("Filters"))
                If Not String.IsNullOrEmpty(strFilters) Then
                    Dim objXMLFilters As XElement = XElement.Parse(strFilters)

                    For Each objXMLFilter As XElement In objXMLFilters.Descendants
                        Dim strFilterValues As String() = objXMLFilter.Value.Split(";"c)
                        ' A filter name with no stored value does not remove the row.
                        If m_dicFilters.ContainsKey(objXMLFilter.Name.ToString) AndAlso Not strFilterValues.Contains(m_dicFilters(objXMLFilter.Name.ToString)) Then
                            ' Rows are collected and removed after the indexed loop, since
                            ' removing during the loop would shift the indexes being walked.
                            lstMDTFiltersToRemove.Add(objMDTRow)
                            Exit For
                        End If
                    Next
                End If
            Next

            For Each objFilterRow As DataRow In lstMDTFiltersToRemove
                MetadataTable.Rows.Remove(objFilterRow)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the value of the first Property with that name in the first row entity, or Nothing
    ''' when none matches. Failures, such as a table with no entities, are logged and also give
    ''' Nothing, which the caller skips as empty.
    ''' </summary>
    Private Function GetFirstPropertyValue(PropertyName As String) As String
        Dim PropertyValue As String = Nothing

        Try
            Dim objXMLEntity As XElement = m_objXMLRowsEntities.Descendants("Entity").FirstOrDefault

            For Each xmlProperty As XElement In objXMLEntity.Descendants("Property")
                If xmlProperty.Attribute("name").Value = PropertyName Then
                    PropertyValue = xmlProperty.Attribute("value").Value()
                    Exit For
                End If
            Next
        Catch ex As Exception
            WriteErrorToFile("cXMLTable", "GetFirstPropertyValue", CByte(m_intControllerID), m_intMenuID,
                             "Failed to get property value of property name '" & PropertyName & "' due to an error: " & ex.ToString)
        End Try

        Return PropertyValue
    End Function

    ''' <summary>
    ''' Always reports 0 for both bounds and an empty message, whatever the arguments; the same
    ''' member object is returned on every call.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer _
                                             , ByVal col_num As Integer _
                                             , ByVal dt_table As DataTable _
                                             , UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = CStr(0)
        m_objNumricMinMaxValue.MinValue = CStr(0)

        m_objNumricMinMaxValue.Message = ""
        Return m_objNumricMinMaxValue

    End Function

    ''' <summary>
    ''' Clears the attributes table and then picks the sub header text from SubHeaderOptions, using
    ''' the current value of the filter that the sub header names. If that filter was never stored,
    ''' the lookup throws and is logged, leaving the attributes table empty.
    ''' </summary>
    Private Sub ResetAndApplySubHeaderIfNeeded(SelectedLanguage As Lang)
        If Me.m_objSubHeaderAttribute IsNot Nothing Then
            Me.AttributesTable.Clear()
            Dim strSubHeaderText As String
            Try
                strSubHeaderText = Me.m_objSubHeaderAttribute.SubHeaderOptions(Me.m_dicFilters(Me.m_objSubHeaderAttribute.AttributeName))
                AddRowToAttributesTable(ATTRIBUTE_SUBHEADER, strSubHeaderText)
            Catch ex As Exception
                WriteErrorToFile("cXMLTable",
                    "ResetAndApplySubHeaderIfNeeded", CByte(m_intControllerID), 0,
                    $"MenuClass:'{TableClassName}' failed applying dynamic sub header: {ex.ToString()}")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Never rejects a value: it copies the pre-change table, writes the new value into the copy
    ''' and reports No_ERROR in the shared result object.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String _
                                              , ByVal row_num As Integer _
                                              , ByVal col_num As Integer _
                                              , ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.No_ERROR
        m_objCheckValidationResult.ErrorMsg = ""
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value

        Return m_objCheckValidationResult

    End Function

    ''' <summary>
    ''' must call set row and cols num + init str cell after applying pages filters
    ''' +  attributes to each table
    ''' </summary>
    ''' <param name="TablePreferncesSet"></param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' m_objTableInitSet is kept because device-ID display later reads its DeviceGroups.
        m_objTableInitSet = TablePreferncesSet
        m_objCommunicationMessageAssembly = TablePreferncesSet.CommunicationMessageAssembly
        LoadTableMetadata()

    End Sub
    ''' <summary>
    ''' Skipped only when both lists already have entries, so a table with no templated or device
    ''' fields rebuilds them on every call. Any failure is logged and swallowed, which can leave the
    ''' lists partly filled.
    ''' </summary>
    Private Sub ApplyMDTTemplates()
        Try

            If m_lstTemplatedAttributes IsNot Nothing AndAlso m_lstTemplatedAttributes.Count > 0 AndAlso m_lstDeviceIDFields IsNot Nothing AndAlso m_lstDeviceIDFields.Count > 0 Then 'no need for initialization
                Exit Sub
            End If

            m_lstTemplatedAttributes = New List(Of String)
            m_lstDeviceIDFields = New List(Of String)

            If ScreenTemplate = MDT_ScreenTemplate.MenuListTemplate Then
                ApplyMenuTableTemplates()
                ApplyDeviceIDRows()
            Else
                ApplySetpointTemplates()
            End If

            ' The unit-type list is filled last, so its positions follow the metadata after
            ' expansion and ReorganiseMDT.
            ReorganiseMDT(ScreenTemplate)
            FillUnitTypesInnerList()

        Catch ex As Exception
            WriteErrorToFile("cXMLTable", "ApplyMDTTemplates", CByte(m_intControllerID), m_intMenuID,
                             "Failed applying templates MDT to current menu table: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each UnitType name is parsed to its enum and stored through CByte, so its value must fit in
    ''' a byte.
    ''' </summary>
    Private Sub FillUnitTypesInnerList()
        m_lstUnitTypes = New List(Of MDT_UnitTypes)

        For Each obj As DataRow In MetadataTable.Rows
            Dim strUnitType As String = CStr(obj("UnitType"))
            Dim objEnumU As Object = [Enum].Parse(GetType(DalnoMex.MDT_UnitTypes), strUnitType)
            m_lstUnitTypes.Add(CType(CByte(objEnumU), DalnoMex.MDT_UnitTypes))
        Next
    End Sub
    ''' <summary>
    ''' Replaces each metadata row whose FieldName contains "Template" with one row per
    ''' comma-separated value of the matching property in the first entity. For "T_SpeedTemplate"
    ''' with Speed = "1,2,3", it adds T_SpeedTemplate_1 to _3 and removes the original. Header text
    ''' "0" becomes "1", "2", "3"; header "Spd" becomes "Spd1" and so on.
    ''' </summary>
    Private Sub ApplyMenuTableTemplates()

        Dim shortAdd As Object = 0
        ' Select returns an array of rows, so inserting and removing rows inside the loop does not
        ' disturb this enumeration; the row index is looked up afresh each time.
        For Each drMDT In MetadataTable.Select($"{"FieldName"} like '%{"Template"}%'")

            Dim strFieldName As String = CStr(drMDT("FieldName"))
            Dim intMDTRowIndex = MetadataTable.Rows.IndexOf(drMDT)
            Dim objAttributeName As Object = strFieldName.Replace("Template", "").
                    Replace($"{TableClassName}_", "")

            m_lstTemplatedAttributes.Add(CStr(objAttributeName))

            Dim xmlFields As IEnumerable(Of XElement) = m_objXMLRowsEntities.Descendants("Entity").First.Descendants("Property")

            ' If no property matches, FirstOrDefault gives Nothing and the .Attribute call throws,
            ' which ApplyMDTTemplates logs.
            Dim strValues As String = (From xmlElem As XElement In xmlFields
                                       Where xmlElem.Attribute("name").Value = objAttributeName).
                        FirstOrDefault().Attribute("value").Value

            Dim strArr() As String = strValues.Split(","c)

            For iStrArr = 0 To strArr.Length - 1
                Dim drNew As DataRow = MetadataTable.NewRow()
                ' The new row starts as a full copy of the template row's values, and only its
                ' names and headers are changed.
                drNew.ItemArray = CType(drMDT.ItemArray.Clone, Object())
                drNew("FieldName") = String.Concat(strFieldName, "_", iStrArr + 1)

                'arrivata la testata deve essere 1 se  0 base xml, iStrArr + 1 solo template
                drNew("HeaderText") = If(drNew("HeaderText") = "0",
                                                        (iStrArr + 1).ToString(),
                                                        $"{drNew("HeaderText")}{iStrArr + 1}")

                drNew("MobileHeaderText") = If(drNew("MobileHeaderText") = "0",
                                                        (iStrArr + 1).ToString(),
                                                        $"{drNew("MobileHeaderText")}{iStrArr + 1}")

                MetadataTable.Rows.InsertAt(drNew, intMDTRowIndex + 1 + increase(shortAdd))

            Next
            MetadataTable.Rows.RemoveAt(intMDTRowIndex)

        Next
    End Sub

    ''' <summary>
    ''' Records, without the table prefix, the name of each field whose UnitType contains
    ''' "UT_DEVICEID", so conversion routes it to ConvertDeviceIdToDisplayData, and writes the enum
    ''' value back into the row's UnitType.
    ''' </summary>
    Private Sub ApplyDeviceIDRows()

        For Each drMDT As DataRow In MetadataTable.Select($"{"UnitType"} like '%{"UT_DEVICEID"}%'")

            Dim objAttributeName As Object = CStr(drMDT("FieldName")).Replace("Template", "").
                        Replace($"{TableClassName}_", "")
            m_lstDeviceIDFields.Add(CStr(objAttributeName))
            drMDT("UnitType") = MDT_UnitTypes.UT_DEVICEID

        Next

    End Sub

    ''' <summary>
    ''' Same expansion as ApplyMenuTableTemplates, but it numbers CaptionText with a space, so
    ''' caption "Temp" gives "Temp 1", "Temp 2", while "0" gives plain numbers.
    ''' </summary>
    Private Sub ApplySetpointTemplates()
        Dim shortAdd As Object = 0
        For Each drMDT In MetadataTable.Select($"{"FieldName"} like '%{"Template"}%'")

            Dim strFieldName As String = CStr(drMDT("FieldName"))
            Dim intMDTRowIndex = MetadataTable.Rows.IndexOf(drMDT)
            Dim objAttributeName As Object = strFieldName.Replace("Template", "").Replace($"{TableClassName}_", "")

            m_lstTemplatedAttributes.Add(CStr(objAttributeName))

            Dim xmlFields As IEnumerable(Of XElement) = m_objXMLRowsEntities.Descendants("Entity").First.Descendants("Property")

            Dim strValues As String = (From xmlElem As XElement In xmlFields
                                       Where xmlElem.Attribute("name").Value = objAttributeName).
                        FirstOrDefault().Attribute("value").Value

            Dim strArr() As String = strValues.Split(","c)

            For iStrArr = 0 To strArr.Length - 1
                Dim drNew As DataRow = MetadataTable.NewRow()
                drNew.ItemArray = CType(drMDT.ItemArray.Clone, Object())
                drNew("FieldName") = String.Concat(strFieldName, "_", iStrArr + 1)

                drNew("CaptionText") = If(drNew("CaptionText") = "0",
                                                        (iStrArr + 1).ToString(),
                                                        $"{drNew("CaptionText")} {iStrArr + 1}")

                MetadataTable.Rows.InsertAt(drNew, intMDTRowIndex + 1 + increase(shortAdd))

            Next
            MetadataTable.Rows.RemoveAt(intMDTRowIndex)

        Next
    End Sub

    Private Sub PrepareOrderDictionary()
        ' Built once per instance; positions come from m_dtMDTTable row order, starting at 0.
        If Not (m_dicNameToOrder Is Nothing OrElse m_dicNameToOrder.Count = 0) Then
            'don't create a new dictionary for each instance
            Exit Sub
        End If

        m_dicNameToOrder = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        Dim shortCounter As Short = 0 'zero based
        For Each drMDT As DataRow In m_dtMDTTable.Rows
            ' A FieldName repeated in the metadata, ignoring case, makes Add throw
            ' ArgumentException.
            m_dicNameToOrder.Add(CStr(drMDT("FieldName")), CInt(shortCounter))
            shortCounter += 1
        Next
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

    End Sub

    ''' <summary>
    ''' Writes grid cells back into the Property value attributes, entity by entity in the same
    ''' order as the display. DeviceID properties are never written back. Any error is logged, and
    ''' AbortTransmit is set so the caller can skip sending.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            Dim intDataColumn As Integer
            Dim tableRowNum As Integer = 0

            ' Descendants also counts nested Entity elements, while
            ' ConvertDataFromStructureToDataTable takes only direct children. The row numbering
            ' matches only when entities are not nested.
            Dim xmlData = m_objXMLRowsEntities.Descendants("Entity").ToArray()
            For irowEntity = 0 To xmlData.Count - 1
                Dim xmlRowEntity As XElement = xmlData(irowEntity)

                Dim xmlrowEntityProps = xmlRowEntity.Descendants("Property").ToArray()
                For irowEntityProps = 0 To xmlrowEntityProps.Count - 1

                    Dim xmlrowEntityProp = xmlrowEntityProps(irowEntityProps)

                    If (xmlrowEntityProp.Attribute("name").Value) = "DeviceID" Then
                        Continue For
                    End If

                    Dim strfield As String = String.Format("{0}_{1}", TableClassName, xmlrowEntityProp.Attribute("name").Value)

                    ' Templated fields are tested first, because they have only numbered
                    ' "Template_n" keys and no plain key in the dictionary.
                    If IsArrayField(xmlrowEntityProp.Attribute("value").Value, strfield) Then

                        xmlrowEntityProp.Attribute("value").Value = ConvertTemplateColumnsValuesToXmlValues(dg_table, tableRowNum, strfield)

                    ElseIf m_dicNameToOrder.ContainsKey(strfield) Then
                        intDataColumn = m_dicNameToOrder(strfield) 'Get the data column number from the MDT
                        If ScreenTemplate = MDT_ScreenTemplate.MenuListTemplate Then
                            xmlrowEntityProp.Attribute("value").Value = ParseViewValueToXmlValue(CStr(dg_table.Item(tableRowNum, intDataColumn)) _
                                                                                                 , m_lstUnitTypes(intDataColumn))

                        ElseIf ScreenTemplate = MDT_ScreenTemplate.SetPointTemplate Then
                            ' Setpoint layout: the field's position is the grid row, and the value
                            ' is read from column 1.
                            xmlrowEntityProp.Attribute("value").Value = ParseViewValueToXmlValue(CStr(dg_table.Item(m_dicNameToOrder(strfield), 1)) _
                                                                                                 , m_lstUnitTypes(intDataColumn))
                        End If
                    End If
                Next irowEntityProps
                tableRowNum += 1
            Next irowEntity
        Catch ex As Exception
            WriteErrorToFile("cXMLTable", "UpdateStruct", 0, 0, ex.Message)
            AbortTransmit = True
        End Try

    End Sub

    ''' <summary>
    ''' A field counts as an array when the number of its "Template" metadata rows equals the number
    ''' of comma parts in its current value. For example, three T_SpeedTemplate_n rows and "1,2,3"
    ''' give True, while a plain field has no such rows and gives False.
    ''' </summary>
    Private Function IsArrayField(ByVal value As String, fieldName As String) As Boolean
        Dim drArray = MetadataTable.Select(String.Format("{0} LIKE '{1}Template%'", "FieldName", fieldName)).ToList()


        If drArray.Count = value.Split(","c).Count() Then
            Return True
        End If

        Return False

    End Function

    Private Function ConvertTemplateColumnsValuesToXmlValues(ByVal dg_table As datagridTable, ByVal rowIndex As Integer, ByVal fieldName As String) As String
        Dim returnValue As String = String.Empty 'This variable works as helper
        ' Gathers every order key that begins with the field name and "Template_" and joins their
        ' cells. Cells holding 10, 20 and 30 give ",10,20,30", and the trim then gives "10,20,30".
        Dim lstOrder = (From key As String In m_dicNameToOrder.Keys
                        Where key.StartsWith(fieldName & "Template_", StringComparison.OrdinalIgnoreCase)).ToList()

        For j = 0 To lstOrder.Count - 1

            If ScreenTemplate = MDT_ScreenTemplate.SetPointTemplate Then
                ' Setpoint reads column 1 of each template field's row; a menu list reads the
                ' current row at each template field's column.
                returnValue = String.Format("{0},{1}", returnValue, dg_table.Item(m_dicNameToOrder(lstOrder(j)), 1))
            Else
                returnValue = String.Format("{0},{1}", returnValue, dg_table.Item(rowIndex, m_dicNameToOrder(lstOrder(j))))
            End If

        Next j

        Return returnValue.TrimStart(CType(",", Char))

    End Function
    ''' <summary>
    ''' Errors from the base class are swallowed, so a language failure leaves the metadata strings
    ''' as they were.
    ''' </summary>
    Public Overrides Sub SetCurrentLangStrInMetaData(ClientLanguage As Lang)
        Try
            MyBase.SetCurrentLangStrInMetaData(ClientLanguage)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Uses the counts set by SetRowsAndColsNum, so that method must run first.
    ''' </summary>
    Public Overrides Sub AddRowsAndColumnsToDatatable(ByRef dg_table As datagridTable)
        dg_table.AddColumns(m_intTableTotalColumns)
        dg_table.AddRows(m_intTableTotalRows)
    End Sub

#End Region


#Region " Offline mode"

    ''' <summary>
    ''' Only when saving to offline is enabled and the table is not itself in offline mode: it
    ''' creates the house and room folders and then saves the XML as TableClassName.xml, replacing
    ''' any earlier file of that name.
    ''' </summary>
    Protected Overloads Sub SaveDataToOfflineIfRequired(ByVal XMLData As XElement,
                                              ByVal HouseNumber As Byte,
                                              ByVal RoomNumber As UInt16)
        If IsSaveToOffline AndAlso Not IsOfflineMode Then
            Utilities.CreateDirectory($"{XMLFolder}\{HouseNumber}")
            Utilities.CreateDirectory($"{XMLFolder}\{HouseNumber}\{RoomNumber}")
            XMLData.Save($"{XMLFolder}\{HouseNumber}\{RoomNumber}\{TableClassName}.xml")
        End If
    End Sub

#End Region


End Class
