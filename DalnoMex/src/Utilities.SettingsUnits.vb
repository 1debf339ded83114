' Reads and writes per-controller settings tables in XML files and converts measurement values
' between display units. Controllers are stored as Controller elements keyed by an ID attribute of
' the form Type_ID_Major_Minor_Revision. AddControllerToSettingFile must create that element
' before WriteValueToDataTag can append Table children to it, and the ReadDataTagValue overloads
' later find those tables by command, version and length. A second pair of routines works on a
' different layout, in which blocks carry a tableNum attribute and a Data child. Several methods
' log failures through WriteErrorToFile and return False or an empty string; the others let
' exceptions reach the caller.
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.IO
Imports System.Drawing.Printing
Imports System.Globalization
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports log4net.Repository.Hierarchy
Imports log4net.Appender
Imports log4net
Imports log4net.Layout
Imports System.Text
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.Web.Script.Serialization

Partial Public Class Utilities

#Region "Get Controller List From XML"
   ''' <summary>
   ''' Replaces any existing entry for the controller with a fresh, empty Controller element, so any
   ''' Table children written earlier for that exact key are dropped. controller_info is late bound
   ''' and must expose ControllerType, ControllerID and the three version parts.
   ''' </summary>
   Public Shared Function AddControllerToSettingFile(ByVal file_path As String, ByVal controller_info As Object) As Boolean
      Dim doc As New XmlDocument
      Dim elem As XmlElement
      Dim search_string As String = "" 'Search Xpath xml string
      Try
         ' The key joins type, ID, major, minor and revision with underscores. For example, type
         ' X, ID 3 and version 2.1.5 give "X_3_2_1_5". WriteValueToDataTag builds the same key,
         ' and callers of the string-array ReadDataTagValue must pass the same five parts in this
         ' order.
         search_string &= controller_info.ControllerType.ToString & "_"
         search_string += CType(controller_info.ControllerID & "_", Object)
         search_string += CType(controller_info.ControllerVersionMajor & "_", Object)
         search_string += CType(controller_info.ControllerVersionMinor & "_", Object)
         search_string &= controller_info.ControllerVersionRevision.ToString

         Dim search_string_xpath As String = "//Controller[@ID='" & search_string & "']"
         doc.Load(file_path)
         elem = CType(doc.SelectSingleNode(search_string_xpath), XmlElement)

         'Check if controller entry exist so we need to remove is entirly
         If (Not elem Is Nothing) Then
            ' RemoveChild requires the match to be a direct child of the root element. If it is
            ' not, RemoveChild throws, and the method logs the error and returns False.
            doc.DocumentElement.RemoveChild(elem)
         End If

         ' The attribute order matters: House is the third attribute, and both
         ' GetControllersListFromXMLSettingFile overloads read it as Attributes(2).
         elem = doc.CreateElement("Controller")
         elem.SetAttribute("ID", search_string)
         elem.SetAttribute("Type", controller_info.ControllerType.ToString)
         elem.SetAttribute("House", controller_info.ControllerID)
         elem.SetAttribute("Major_Version", controller_info.ControllerVersionMajor)
         elem.SetAttribute("Minor_Version", controller_info.ControllerVersionMinor)
         elem.SetAttribute("Revision_Version", controller_info.ControllerVersionRevision)

         doc.DocumentElement.AppendChild(elem)
         doc.Save(file_path)

         Return True
      Catch ex As Exception
         ' controller_info is dereferenced again here, so a null or incomplete object raises a new
         ' exception from inside the handler.
         WriteErrorToFile("Functions", "AddControllerToSettingFile", controller_info.ControllerID, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
         Return False
      End Try
 End Function

   ''' <summary>
   ''' Appends the House number of every Controller element to the caller's list, without removing
   ''' duplicates or clearing the list first. Load errors and non-numeric House values are thrown to
   ''' the caller.
   ''' </summary>
   Public Shared Sub GetControllersListFromXMLSettingFile(ByVal file_path As String, ByRef controllers_list As List(Of Integer))
      Dim doc As New XmlDocument
      Dim node_list As XmlNodeList
      Dim search_string As String = "" 'Search Xpath xml string
      Dim search_string_xpath As String = "//Controller"
      doc.Load(file_path)
      node_list = doc.SelectNodes(search_string_xpath)

      For Each node As XmlNode In node_list
         controllers_list.Add(CType(node.Attributes(2).Value, Integer))
      Next
   End Sub

   ''' <summary>
   ''' Collects the House numbers of stored controllers whose Type and Major_Version match any entry
   ''' in site_controllers_info. Each entry is read through its ControllerData member. A house is
   ''' added only if the list does not already hold it, so overlapping matches appear once.
   ''' </summary>
   Public Shared Sub GetControllersListFromXMLSettingFile(ByVal file_path As String, ByVal site_controllers_info As List(Of Object), ByRef controllers_list As List(Of Integer))
      Dim doc As New XmlDocument
      Dim node_list As XmlNodeList
      Dim search_string As String = "" 'Search Xpath xml string
      Dim search_string_xpath As String

      doc.Load(file_path)
      For Each controller_info As Object In site_controllers_info
         ' Minor version and revision are not part of the filter, so controllers that differ only
         ' in those parts all match.
         search_string_xpath = "//Controller[@Type='" & controller_info.ControllerData.ControllerType.ToString & "' and @Major_Version='" & controller_info.ControllerData.ControllerVersionMajor & "']"
         node_list = doc.SelectNodes(search_string_xpath)

         For Each node As XmlNode In node_list
            If Not controllers_list.Contains(CType(node.Attributes(2).Value, Integer)) Then
               controllers_list.Add(CType(node.Attributes(2).Value, Integer))
            End If
         Next
      Next
   End Sub

#End Region


   ''' <summary>
   ''' Appends a Table element to an existing controller, with children in the order Table_Version,
   ''' Table_Length, Table_Data. Repeated calls append further Table elements and keep the earlier
   ''' ones, and single-node lookups then return the first one in document order.
   ''' </summary>
   Public Shared Function WriteValueToDataTag(ByVal table_name As String, ByVal TableCommandID As Byte, ByVal table_version As TableVersion, ByVal TotalTableDataSize As UInt16, ByVal data_value As String, ByVal file_path As String, ByVal controller_info As Object) As Boolean
      Dim doc As New XmlDocument
      Dim search_string As String = "" 'Search Xpath xml string
      Dim DataTableEL As XmlElement
      Dim DataChildElements(2) As XmlElement
      Dim DataChildText(2) As XmlText
      Dim search_string_xpath As String

      Try
         search_string &= controller_info.ControllerType.ToString & "_"
         search_string += controller_info.ControllerID & "_"
         search_string += controller_info.ControllerVersionMajor & "_"
         search_string += controller_info.ControllerVersionMinor & "_"
         search_string &= controller_info.ControllerVersionRevision.ToString

         doc.Load(file_path)
         Dim controllers_node_list As XmlNodeList = doc.SelectNodes("//Controller")
         search_string_xpath = "//Controller[@ID='" & search_string & "']"
         ' If AddControllerToSettingFile has not created this controller, the lookup returns
         ' Nothing, the AppendChild below throws, and the method returns False.
         Dim ControllerNodeEL As XmlElement = CType(doc.SelectSingleNode(search_string_xpath), XmlElement)

         DataTableEL = doc.CreateElement("Table")
         DataTableEL.SetAttribute("table_name", table_name)
         DataTableEL.SetAttribute("table_cmd", TableCommandID)
         ControllerNodeEL.AppendChild(DataTableEL)

         DataChildElements(0) = doc.CreateElement("Table_Version")
         DataChildElements(1) = doc.CreateElement("Table_Length")
         DataChildElements(2) = doc.CreateElement("Table_Data")

         ' The version is written as its Short value. ReadDataTagValue concatenates the enum into
         ' its XPath, which in VB also yields the numeric value, so the two forms match.
         DataChildText(0) = doc.CreateTextNode(CShort(table_version))
         DataChildText(1) = doc.CreateTextNode(TotalTableDataSize.ToString)
         DataChildText(2) = doc.CreateTextNode(data_value)

         DataTableEL.AppendChild(DataChildElements(0))
         DataTableEL.LastChild.AppendChild(DataChildText(0))
         DataTableEL.AppendChild(DataChildElements(1))
         DataTableEL.LastChild.AppendChild(DataChildText(1))

         ' Table_Data must be appended last, because the string-array ReadDataTagValue returns
         ' LastChild.InnerText.
         DataTableEL.AppendChild(DataChildElements(2))
         DataTableEL.LastChild.AppendChild(DataChildText(2))
         doc.Save(file_path)

         Return True
      Catch ex As Exception
         WriteErrorToFile("Functions", "WriteValueToDataTag", controller_info.ControllerID, TableCommandID, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Sets the Data child of the first block whose tableNum attribute equals table_number, then
   ''' rewrites the whole file using the system default encoding. The document is fully loaded into
   ''' memory before the file is deleted, and the writer then recreates the file from the in-memory
   ''' copy.
   ''' </summary>
   Public Shared Sub WriteValueToDataTag(ByVal table_number As Byte, ByVal data_value As String, ByVal file_path As String)
      Dim file_encoding As Encoding = System.Text.Encoding.Default
      Dim index As Integer = 0
      Dim doc As New XmlDocument()
      doc.Load(file_path)
      Dim DocNav As XPath.XPathNavigator = doc.CreateNavigator()
      File.Delete(file_path)
      Dim dWriter_x As New XmlTextWriter(file_path, file_encoding)
      dWriter_x.Formatting = Formatting.Indented
      dWriter_x.WriteStartDocument()
      DocNav.MoveToChild(XPath.XPathNodeType.Element)
      Dim blocksIter As XPath.XPathNodeIterator = DocNav.SelectChildren(XPath.XPathNodeType.Element)

      Do While blocksIter.MoveNext()
         Dim st As String = blocksIter.Current.GetAttribute("tableNum", blocksIter.Current.NamespaceURI)
         ' StrComp turns table_number into its decimal text and compares it case-insensitively
         ' with the attribute; a block without the attribute yields an empty string and does not
         ' match.
         If StrComp(st, table_number, vbTextCompare) = 0 Then
            blocksIter.Current.MoveToFirstChild()
            ' The loop walks siblings until it reaches a child named Data, giving up after 11
            ' steps. MoveToNext leaves the navigator in place at the last sibling, so a block
            ' without a Data child simply runs the count up. For example, if Data is the third
            ' child, the loop stops with index 2 and the value is written.
            Do Until StrComp(blocksIter.Current.Name, "Data", vbTextCompare) = 0 Or index >= 11
               blocksIter.Current.MoveToNext()
               index = index + 1
            Loop
            ' When no Data child was reached, nothing is changed, but the file is still rewritten
            ' below.
            If index < 10 Then
               blocksIter.Current.SetValue(data_value)
            End If
            blocksIter.Current.MoveToParent()
            Exit Do
         End If
      Loop
      blocksIter.Current.MoveToRoot()
      blocksIter.Current.WriteSubtree(dWriter_x)
      dWriter_x.Close()
   End Sub

   ''' <summary>
   ''' Mirrors the tableNum/Data lookup of WriteValueToDataTag, but only reads. It returns an empty
   ''' string when no block matches or no Data child is reached.
   ''' </summary>
   Public Shared Function ReadDataTagValue(ByVal table_number As Short, ByVal file_path As String) As String
      Dim ReadValue As String = ""
      Dim index As Integer = 0
      Dim file_encoding As Encoding = System.Text.Encoding.Default
      Dim reader As New XmlDocument()
      reader.Load(file_path)
      Dim DocNav As XPath.XPathNavigator = reader.CreateNavigator()
      DocNav.MoveToFirstChild()
      Dim blocksIter As XPath.XPathNodeIterator = DocNav.SelectChildren(XPath.XPathNodeType.Element)
      Do While blocksIter.MoveNext()
         Dim st As String = blocksIter.Current.GetAttribute("tableNum", blocksIter.Current.NamespaceURI)
         If StrComp(st, table_number, vbTextCompare) = 0 Then
            blocksIter.Current.MoveToFirstChild()
            Do Until StrComp(blocksIter.Current.Name, "Data", vbTextCompare) = 0 Or index >= 11
               blocksIter.Current.MoveToNext()
               index = index + 1
            Loop
            If index < 10 Then
               ReadValue = blocksIter.Current.Value
            End If
            Exit Do
         End If
      Loop
      Return ReadValue
   End Function

   ''' <summary>
   ''' Finds a Table by controller key, table_cmd, Table_Version text and Table_Length text, and
   ''' returns the text of the table's last child, which is Table_Data as written by
   ''' WriteValueToDataTag. If nothing matches, it returns the literal "ERROR: Incorrect Data", so
   ''' callers must compare against that text rather than test for empty.
   ''' </summary>
   Public Shared Function ReadDataTagValue(ByVal table_cmd As Short, _
                                           ByVal table_version As TableVersion, _
                                           ByVal TotalTableDataSize As Integer, _
                                           ByVal controller_info() As String, _
                                           ByVal file_path As String, _
                                           controller_setting_to_load As Integer) As String
      'This funtion response to read data by table cmd from xml file by specific controller info
      Dim ReturnValue As String = "ERROR: Incorrect Data"
      Dim doc As New XmlDocument
      Dim search_string As String = "" 'Search Xpath xml string
      Dim search_string_xpath As String
      ' Joins the parts with underscores and no trailing separator. For example,
      ' {"X","3","2","1","5"} gives "X_3_2_1_5", the same key AddControllerToSettingFile writes.
      For i As Short = 0 To controller_info.Length - 1
         If search_string <> "" Then search_string &= "_"
         search_string &= controller_info(i)
      Next

      doc.Load(file_path)
      search_string_xpath = "//Controller[@ID='" & search_string & "']/Table[@table_cmd='" & table_cmd & "' and Table_Version='" & table_version & "' and Table_Length ='" & TotalTableDataSize & "']"
      Dim DataTable As XmlElement = CType(doc.SelectSingleNode(search_string_xpath), XmlElement)
      If Not DataTable Is Nothing Then ReturnValue = DataTable.LastChild.InnerText
      Return ReturnValue
   End Function

   ''' <summary>
   ''' Works on a Controller element the caller already holds, not on a file. Only error_type and
   ''' src report problems. A table that is found and matches leaves error_type untouched, so a
   ''' variable the caller reuses must be reset to None first.
   ''' </summary>
   Public Shared Function ReadDataTagValue(ByVal table_cmd As Short, _
                                           ByVal table_version As TableVersion, _
                                           ByVal TotalTableDataSize As Integer, _
                                           ByVal controller_setting As Object,
                                           Optional ByRef error_type As DOWNLOAD_UPLOAD_SETTING_MESSAGES = DOWNLOAD_UPLOAD_SETTING_MESSAGES.None, Optional ByRef src As String = "") As String
      Dim ReturnValue As String = ""
      Dim search_string As String = "" 'Search Xpath xml string
      Dim SelectedTableEL As XmlElement
      Try
         Dim doc As XmlElement = controller_setting
         'Table_cmd
         search_string = "Table[@table_cmd='" & table_cmd & "']"
         ' The relative path only searches direct Table children of this controller.
         SelectedTableEL = controller_setting.SelectSingleNode(search_string)
         Dim node_list As XmlNodeList = controller_setting.SelectNodes(search_string)
         If Not SelectedTableEL Is Nothing Then
            'Verify Version
            If CDbl(SelectedTableEL.GetElementsByTagName("Table_Version").Item(0).InnerText) = table_version Then
               ReturnValue = SelectedTableEL.GetElementsByTagName("Table_Data").Item(0).InnerText
            Else
               'new added fail messgae for specific table version
               src = SelectedTableEL.GetElementsByTagName("Table_Version").Item(0).InnerText
               error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.Table_Ver_Mismatch
            End If
         Else
            'Added fail messgae but controller not found here
            error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.Table_Not_Found
         End If
         Return ReturnValue
      Catch ex As Exception
         error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.General_Error
         WriteErrorToFile("Functions", "ReadDataTagValue", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
         Return ""
      End Try
   End Function

#Region "Import and Export Setting To XML"
    '------------------New way to save controller information in XML with controller type classes--------
   Public Shared Sub SerializeObjectToXMLFile(ByVal ObjType As Type, ByVal obj As Object, ByVal file_name As String)
      ' Writes obj to file_name with ".xml" appended. Errors are only logged, so the caller is not
      ' told that the save failed.
      Try
         Dim x As XmlSerializer = New XmlSerializer(ObjType)
         Dim writer As TextWriter = New StreamWriter(file_name & ".xml")
         x.Serialize(writer, obj)
         writer.Close()
      Catch ex As Exception
         WriteErrorToFile("clsXml", "SerializeObjectToXMLFile", 0, 0, "In Saving " & file_name & " in " & ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      End Try
   End Sub

   ''' <summary>
   ''' Unlike SerializeObjectToXMLFile, this does not add ".xml", so the caller must pass the full
   ''' file name. obj is assigned only on success, and False means it keeps its earlier value.
   ''' </summary>
   Public Shared Function DeserializeXMLFileToObject(ByVal ObjType As Type, ByRef obj As Object, ByVal file_name As String) As Boolean
      Try
         Dim x As XmlSerializer = New XmlSerializer(ObjType)
         Using reader As FileStream = New FileStream(file_name, FileMode.Open, FileAccess.Read)
            obj = x.Deserialize(reader)
         End Using
         Return True
      Catch ex As Exception
         ' XmlSerializer reports bad content as an InvalidOperationException whose inner exception
         ' holds the useful detail, so that message is logged when present.
         Dim error_message As String = If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)
         WriteErrorToFile("clsXml", "DeserializeXMLFileToObject", 0, 0, "In Reading " & file_name & " in " & error_message, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
         Return False
      End Try
   End Function
#End Region

   ''' <summary>
   ''' Loads busyCursor.cur from the skin folder through the Win32 LoadCursorFromFile call. If the
   ''' returned handle is zero, it logs the error and returns the default cursor.
   ''' </summary>
   Public Shared Function SetBusyCursor() As Cursor
      Dim p As IntPtr = IntPtr.Zero
      Dim strCursorFileName As String = SpecialSkinFolder & "\Cursors\busyCursor.cur"
      p = LoadCursorFromFile(strCursorFileName)
      ' SavedCursor is captured from the default cursor before the load result is checked, so it
      ' is updated even when loading fails.
      SavedCursor = Icon.FromHandle(Cursors.Default.CopyHandle)
      If p.Equals(IntPtr.Zero) Then
         WriteErrorToFile("Functions", "SetBusyCursor", 0, 0, "Error loading cursor from file.", 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
         Return Cursors.Default
      End If
      Return New Cursor(p)
   End Function

   Public Shared Function SetDefaultCursor() As Cursor
      Return Cursors.Default
   End Function

   ''' <summary>
   ''' Inserts a space before each digit or upper-case letter unless the previous character was
   ''' whitespace. For example, "FanSpeed2" becomes "Fan Speed 2" and "ID" becomes "I D". The first
   ''' character is never preceded by a space.
   ''' </summary>
   Public Shared Function SplitStringToWords(ByVal str As String) As Object
      Dim returnString As String
      Dim BlankFlag As Boolean = False
      ' In VB, Nothing compares equal to an empty string, so a null input fails this test without
      ' throwing; it is logged and returned as Nothing.
      If str IsNot Nothing And str <> String.Empty Then
         returnString = str.Chars(0)
         For Each c As Char In str.Substring(1, str.Length - 1)
            If Char.IsDigit(c) Or Char.IsUpper(c) Then
               If BlankFlag = False Then
                  returnString &= " "
               End If
            End If
            If Char.IsWhiteSpace(c) Then
               BlankFlag = True
            Else
               BlankFlag = False
            End If
            returnString &= c
         Next
      Else
         returnString = str
         WriteErrorToFile("Functions", "SplitStringToWords", 0, 0, "String is null or empty.", 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      End If

      Return returnString
   End Function


   Public Shared Function StringToCapitalFirstLetters(ByVal str As String) As String
      Return StringToCapitalFirstLetters(str, defaultculture)
   End Function

   ''' <summary>
   ''' Lower-cases before title-casing because ToTitleCase leaves all-capital words unchanged. For
   ''' example, "FAN SPEED" becomes "Fan Speed". Strings that start with MDT_LANGKEY or
   ''' "HistoryViewItem_" are returned unchanged. A null str throws.
   ''' </summary>
   Public Shared Function StringToCapitalFirstLetters(ByVal str As String, ByVal culture As CultureInfo) As String
      Dim txtInfo As TextInfo = culture.TextInfo
      If str.StartsWith(MDT_LANGKEY) Then
         Return str
      End If
      If str.StartsWith("HistoryViewItem_") Then
         Return str
      End If
      Return txtInfo.ToTitleCase(str.ToLower)
   End Function

   ''' <summary>
   ''' Converts only F to C or C to F; any other pair formats temp unchanged, so a 10000 reading
   ''' then shows as "10000.0". For F to C, 212 gives "100.0".
   ''' </summary>
   Public Shared Function TempToView(ByVal OriginalUnit As TempUnits, ByVal Unit As TempUnits, ByVal temp As Single, Optional ByVal ShowFZero As Boolean = False) As String
      If OriginalUnit = TempUnits.F And Unit = TempUnits.C Then
         If temp = 10000 Then
            Return "- - -"
         ElseIf temp = 10100 Then
            Return "N/A"
         Else
            Return String.Format("{0:0.0}", ((temp - 32) / 1.8))
         End If

      ElseIf OriginalUnit = TempUnits.C And Unit = TempUnits.F Then
         ' A zero Celsius reading shows as "0.0" unless ShowFZero asks for its Fahrenheit
         ' equivalent, "32.0".
         If temp = 0 Then
            If ShowFZero Then
               Return "32.0"
            Else
               Return String.Format("{0:0.0}", 0)
            End If
         Else
            If temp = 10000 Then
               Return "- - -"
            ElseIf temp = 10100 Then
               Return "N/A"
            Else
               ' The formula uses Unit's numeric value as a multiplier. When that value is 1, it
               ' reduces to 1.8 * temp + 32, so 25 gives "77.0".
               Return String.Format("{0:0.0}", ((1 + 0.8 * Unit) * temp + 32 * Unit))
            End If
         End If
      End If
      Return String.Format("{0:0.0}", temp)
   End Function

   ''' <summary>
   ''' Uses three decimals by default and two when the target is LB; CompleteNumber overrides both
   ''' with a whole number. For example, 10 KG to LB gives 10 * 2.2026 = 22.026, shown as "22.03".
   ''' </summary>
   Public Shared Function WeightToView(ByVal OriginalUnit As WeightUnits, ByVal Unit As WeightUnits, ByVal weight As Single, Optional ByVal CompleteNumber As Boolean = False) As String
      Dim DispFormat As String = "{0:0.000}"
      If Unit = WeightUnits.LB Then
         DispFormat = "{0:0.00}"
      End If
      If CompleteNumber = True Then
         DispFormat = "{0:0}"
      End If
      If OriginalUnit = WeightUnits.KG And Unit = WeightUnits.LB Then
         Return String.Format(DispFormat, weight * 2.2026)
      ElseIf OriginalUnit = WeightUnits.LB And Unit = WeightUnits.KG Then
         Return String.Format(DispFormat, weight / 2.2026)
      End If
      Return String.Format(DispFormat, weight)
   End Function

   ''' <summary>
   ''' Returns a number rather than text. For example, 100 M3H to CFM gives 100 / 1.699 ≈ 58.86, and
   ''' any other unit pair returns Cap unchanged.
   ''' </summary>
   Public Shared Function CapacityToView(ByVal OriginalUnit As CapcityUnits, ByVal Unit As CapcityUnits, ByVal Cap As Single) As Single
      If OriginalUnit = CapcityUnits.M3H And Unit = CapcityUnits.CFM Then
         Return Cap / 1.699
      ElseIf OriginalUnit = CapcityUnits.CFM And Unit = CapcityUnits.M3H Then
         Return Cap * 1.699
      End If
      Return Cap
   End Function

   ''' <summary>
   ''' Non-metric to metric divides by 0.0001450377378 and then multiplies by 0.00001. For example,
   ''' 14.5 becomes about 99974 after the division and 0.99974 after the multiplication.
   ''' </summary>
   Public Shared Function PsiToView(ByVal OriginalUnit As LengthUnits, ByVal Unit As LengthUnits, ByVal PSI As Single) As Single
      If OriginalUnit = LengthUnits.NON_METRIC And Unit = LengthUnits.METERIC Then 'Writing to the controller should change from what you see to Metric
         PSI = PSI / 0.0001450377378
         PsiToView = PSI * 0.00001
      ElseIf OriginalUnit = LengthUnits.METERIC And Unit = LengthUnits.NON_METRIC Then
         PSI = PSI / 0.00001
         PsiToView = PSI * 0.0001450377378
      Else
         PsiToView = PSI
      End If
      ' Rounds to one decimal by formatting and parsing back, so 0.99974 becomes 1.0. Both steps
      ' use the current culture, so the decimal separator stays consistent.
      PsiToView = CSng(String.Format("{0:0.0}", PsiToView))
   End Function

   ''' <summary>
   ''' Divides by the source unit's factor to reach a common base and multiplies by the target
   ''' unit's factor. A source of NONE skips the division. The result is stored in the shared
   ''' m_objConvertedValue before it is formatted with the target unit's display format.
   ''' </summary>
   Public Shared Function PressureToView(ByVal OriginalUnit As PressureUnits, ByVal Unit As PressureUnits, ByVal Pressure As Single)
      'Convert Source to Pa
      If OriginalUnit <> PressureUnits.NONE Then
         Pressure = Pressure / m_arraySngPressureFactor(OriginalUnit) 'Convert value to pa
      End If
      'Convert Pa to Dest
      m_objConvertedValue = Pressure * m_arraySngPressureFactor(Unit)
      Return String.Format(m_arrayStrPressureDisplayFormat(Unit), m_objConvertedValue)
   End Function
   
   ''' <summary>
   ''' Normalises the input to metres per second and then converts to the target unit. For example,
   ''' 36 KM_H becomes 10 m/s and shows as "22.4" in MILE_H. FEET_MIN output has no decimals;
   ''' unknown units pass the value through unchanged.
   ''' </summary>
   Public Shared Function WindSpeedView(ByVal OriginalUnit As SpeedUnits, ByVal Unit As SpeedUnits, ByVal Wind As Single) As String
      Select Case OriginalUnit
         Case SpeedUnits.KM_H
            Wind = Wind / 3.6
         Case SpeedUnits.MILE_H
            Wind = Wind / 2.2369
         Case SpeedUnits.METER_SEC
            Wind = Wind
         Case SpeedUnits.FEET_SEC
            Wind = Wind / 3.2808
         Case SpeedUnits.FEET_MIN
            Wind = Wind / 196.848
         Case Else
            Wind = Wind
      End Select

      Select Case Unit
         Case SpeedUnits.KM_H
            Return String.Format("{0:0.0}", Wind * 3.6)
         Case SpeedUnits.MILE_H
            Return String.Format("{0:0.0}", Wind * 2.2369)
         Case SpeedUnits.METER_SEC
            Return String.Format("{0:0.0}", Wind)
         Case SpeedUnits.FEET_SEC
            Return String.Format("{0:0.0}", Wind * 3.2808)
         Case SpeedUnits.FEET_MIN
            Return String.Format("{0:0}", Wind * 196.848)
         Case Else
            Return String.Format("{0:0.0}", Wind)
      End Select
   End Function

   ''' <summary>
   ''' Unlike the neighbouring converters, this is an instance method, and it returns the scaled
   ''' Single without rounding. For example, 10 MM to INCH gives about 3.937.
   ''' </summary>
   Public Function RainConvertView(ByVal OriginalUnit As RainUnits, ByVal Unit As RainUnits, ByVal rain As Short, ByVal data_direction As DataDirection) As Single
      ' The raw rain value is scaled so that inch to metric is x2.54, as cUnits.RainConvert does.
      If OriginalUnit = RainUnits.INCH And Unit = RainUnits.MM Then
         Return rain * 2.54
      ElseIf OriginalUnit = RainUnits.MM And Unit = RainUnits.INCH Then
         Return rain / 2.54
      End If
      Return rain
   End Function

   ''' <summary>
   ''' EC and pH arrive in hundredths, so 215 gives "2.15". 10000 marks a missing reading and
   ''' 10001 an undefined one, as for the other irrigation readings.
   ''' </summary>
   Public Shared Function ECPHToView_Int(ByVal Value As Object) As String
      ' Value is late bound, so these comparisons and the division follow VB's runtime conversion
      ' rules. CStr also formats with the current culture's decimal separator.
      If Value = 10000 Then Return DASHBOARD_NONE_STRING
      If Value = 10001 Then Return "N/A"
      Return CStr(Value / 100)
   End Function

   ''' <summary>
   ''' Water quantity or flow with one decimal, e.g. 12.345 gives "12.3".
   ''' </summary>
   Public Shared Function FormattedWaterToView(ByVal Water As Single) As String
      Return String.Format("{0:0.0}", Water)
   End Function

   ''' <summary>
   ''' The water to feed ratio arrives in hundredths, so 185 gives "1.85".
   ''' </summary>
   Public Shared Function WaterFeedRateToView(ByVal Rate As UInt32) As String
      ' "/" always divides as floating point in VB, so the UInt32 input keeps its hundredths
      ' instead of being truncated.
      Return String.Format("{0:0.00}", Rate / 100)
   End Function

End Class
