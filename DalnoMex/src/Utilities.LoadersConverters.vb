' Loads language text, main-screen parameter lists and controller command tables from files, and
' moves typed values between byte buffers and variables. Language files are tab-separated with a
' key in the first column; the parameter file is comma- or tab-separated with its rows between
' MainScreenStart and MainScreenEnd markers; the command tables come from an XML file and are
' chosen by controller type and version. The ElementConverter routines pick the width and
' conversion from the runtime type of the value passed in, and those taking Index ByRef move it
' past each field so consecutive calls walk a buffer. The three-argument ElementConverterA keeps
' its own position in shared fields between calls. Most failures are logged through
' WriteErrorToFile and not rethrown.
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.IO

Imports DalnoMex.DalnoMex_Consts

Partial Public Class Utilities


    ''' <summary>
    ''' Builds a LanguageCollection for index_lng from a tab-separated file, one entry per line
    ''' keyed by column 0. For each Lang in m_arrLanguages up to END_OF_LANGUAGE, the column whose
    ''' number equals that Lang value is added to KeyLanguagesStr in that order. A missing file
    ''' returns the empty collection, and a line that fails is logged and skipped while the rest are
    ''' still read.
    ''' </summary>
    Shared Function Load_International_Msg(index_lng As Lang, file_path As String) As LanguageCollection
        Dim [cLng] As New LanguageCollection(index_lng)
        Dim arrTmp() As String

        If My.Computer.FileSystem.FileExists(file_path) Then
            Dim lines = File.ReadAllLines(file_path).ToList
            For Each lin In lines
                Try
                    arrTmp = lin.Split(vbTab)

                    Dim c As New ControllerLanguage(index_lng)
                    c.key = arrTmp(0)
                    For Each lng In m_arrLanguages
                        If lng = Lang.END_OF_LANGUAGE Then Exit For
                        ' Lang values double as column numbers; when a line has fewer columns than
                        ' a language's value, that language's string is left out instead of
                        ' raising an error.
                        If arrTmp.Length > lng Then
                            c.KeyLanguagesStr.Add(arrTmp(lng))
                        End If
                    Next

                    Try
                        ' Any exception from Add is reported as a duplicate key, and the loop
                        ' carries on with the next line.
                        [cLng].Add(c, arrTmp(0))
                    Catch ex As Exception
                        WriteErrorToFile("Utilities", "Load_International_Msg", 0, 0, "Duplicate key value(" & arrTmp(0) & ") found in language File", 0, False)
                    End Try
                Catch ex As Exception
                    WriteErrorToFile("Utilities", "Load_International_Msg", 0, 0, ex.ToString, 0, False)
                End Try

            Next
        Else

        End If
        Return [cLng]
    End Function


    ''' <summary>
    ''' Fills the two ByRef lists with the parameter rows that lie between a MainScreenStart row and
    ''' a MainScreenEnd row. The file is scanned twice: once to choose the delimiter from its first
    ''' record, then to read. Every row after the start marker writes its key (column 0) and name
    ''' (column 1) into the ParameterDefinition argument, marks it displayed, gives it the next grid
    ''' index and adds it and its name to the lists. A missing file leaves both lists untouched.
    ''' </summary>
    Shared Sub LoadControllerMainScreenParameterFromCSVFile(file_path As String, ByRef ListOfParametersDefinition As List(Of Object), ParameterDefinition As MainScreenParameterExtendDefinition, ByRef ListOfParametersNames As List(Of String))
        Dim fields() As String
        Dim delimiter As String = ","
        Dim Reading As Boolean = False
        Dim ParameterIndex As Integer = 0
        Dim Encoding As System.Text.Encoding = System.Text.Encoding.Default
        If Not My.Computer.FileSystem.FileExists(file_path) Then Exit Sub

        ' The stream is opened only to look at the first bytes, and it is closed before
        ' TextFieldParser reopens the file by path.
        Dim aFile As New System.IO.FileStream(file_path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
        If (aFile.CanSeek) Then
            Dim bom(4) As Byte
            aFile.Read(bom, 0, 4)
            ' A leading EF BB BF, FF FE, FE FF or 00 00 FE FF selects Encoding.Unicode for both
            ' passes; any other start keeps the system default code page.
            If ((bom(0) = &HEF And bom(1) = &HBB And bom(2) = &HBF) Or
               (bom(0) = &HFF And bom(1) = &HFE) Or
               (bom(0) = &HFE And bom(1) = &HFF) Or
               (bom(0) = 0 And bom(1) = 0 And bom(2) = &HFE And bom(3) = &HFF)) Then
                Encoding = System.Text.Encoding.Unicode
            Else
                Encoding = System.Text.Encoding.Default
            End If
        End If
        aFile.Close()
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(file_path, Encoding)
            MyReader.SetDelimiters(delimiter)
            ' The first record is parsed with commas; if it comes back as a single field the file
            ' is taken as tab-separated, so a header of Key, a tab, then Name switches the
            ' delimiter to vbTab.
            fields = MyReader.ReadFields()
            If fields.Length = 1 Then
                delimiter = vbTab
            End If
        End Using

        If My.Computer.FileSystem.FileExists(file_path) Then

            Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(file_path, Encoding)
                MyReader.SetDelimiters(delimiter)
                fields = MyReader.ReadFields()
                ' The first record is read again as a header; if it still yields one field with
                ' the chosen delimiter, no rows are read at all.
                If fields.Length <> 1 Then

                    While Not MyReader.EndOfData
                        ' A row that throws, such as one with a single field after the start
                        ' marker, is dropped by the empty handler without any log.
                        Try
                            fields = MyReader.ReadFields()

                            ' Returning here stops at the first end marker, even one found before
                            ' any start marker, and leaves the lists with what was added so far.
                            If fields(0) = "MainScreenEnd" Then
                                Exit Sub
                            End If

                            ' Testing Reading before the start-marker check keeps the
                            ' MainScreenStart row itself out of the lists; adding begins with the
                            ' row after it.
                            If Reading Then
                                ParameterDefinition.Key = fields(0)
                                ParameterDefinition.Name = fields(1)
                                ParameterDefinition.DisplayStatus = True
                                ' IndexInGrid follows the order of the rows: the first row after
                                ' the start marker gets 0, the next 1, and so on.
                                ParameterDefinition.IndexInGrid = ParameterIndex
                                ParameterIndex += 1
                                ListOfParametersDefinition.Add(ParameterDefinition)
                                ListOfParametersNames.Add(ParameterDefinition.Name)
                            End If
                            If fields(0) = "MainScreenStart" Then
                                Reading = True
                            End If
                        Catch ex As Exception

                        End Try
                    End While
                End If
            End Using

        Else
        End If
    End Sub

    ''' <summary>
    ''' Reads up to four bytes from the stream's current position, which moves it forward, and
    ''' returns Encoding.Unicode when they begin with one of the same byte-order marks used above;
    ''' otherwise the variable is never assigned and Nothing is returned.
    ''' </summary>
    Private Shared Function SetFileEncoding(file As FileStream) As System.Text.Encoding
        Dim Encoding As System.Text.Encoding
        Dim bom(4) As Byte
        file.Read(bom, 0, 4)
        If ((bom(0) = &HEF And bom(1) = &HBB And bom(2) = &HBF) Or
           (bom(0) = &HFF And bom(1) = &HFE) Or
           (bom(0) = &HFE And bom(1) = &HFF) Or
           (bom(0) = 0 And bom(1) = 0 And bom(2) = &HFE And bom(3) = &HFF)) Then
            Encoding = System.Text.Encoding.Unicode
        End If


        Return Encoding
    End Function

    ''' <summary>
    ''' Returns the position of the first line equal to SearchedString when SearchTheWholeString is
    ''' set, or of the first line containing it otherwise, and -1 when there is none. For lines "a",
    ''' "bc", "b" and the string "b", a partial search gives 1 and a whole-string search gives 2. A
    ''' Nothing entry in Lines makes Contains throw; the error is logged and -1 returned.
    ''' </summary>
    Public Shared Function SearchStringInLines(SearchedString As String, Lines As List(Of String), _
                                                      Optional SearchTheWholeString As Boolean = False) As Integer
        Dim LineFound As String
        Dim LineIndex As Integer = -1

        Try
            If SearchTheWholeString Then
                LineFound = Lines.FirstOrDefault(Function(line) line = SearchedString)
            Else
                LineFound = Lines.FirstOrDefault(Function(line) line.Contains(SearchedString))
            End If
            ' IndexOf finds the first line equal to the one returned, which is that same line;
            ' when nothing matched, LineFound is Nothing and IndexOf returns -1 unless Lines holds
            ' Nothing entries.
            LineIndex = Lines.IndexOf(LineFound)
        Catch ex As Exception
            WriteErrorToFile("Utilities", "SearchStringInLines", 0, _
                             0, ex.ToString)
        End Try

        Return LineIndex
    End Function
    ''' <summary>
    ''' scan Lang.txt for multi langauge strings for devices, 
    ''' can not workk with already selected language so fields as hebrew,russian,japanese any unselected language
    ''' </summary>
    ''' <param name="LangauesLine"></param>
    ''' <param name="Result"></param>
    ''' <param name="IncludeKeyAndEnglish"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetLangaugeStringForDevices(LangauesLine As List(Of String), ByRef Result As List(Of List(Of String)), Optional IncludeKeyAndEnglish As Boolean = False)
        Dim arrFields() As String
        Dim FoundFields As List(Of String)

        ' By default columns 0 and 1 are skipped; with IncludeKeyAndEnglish every inner list
        ' starts at column 0. Writing N for the value of END_OF_LANGUAGE, each line gives N
        ' strings by default and N + 2 with the flag.
        Dim FirstIndex As Short = 2

        If IncludeKeyAndEnglish Then
            FirstIndex = 0
        End If

        ' The caller's list is emptied first, so Result holds only this call's lines and never
        ' adds to earlier ones.
        Result.Clear()
        For Each currentLine In LangauesLine
            FoundFields = New List(Of String)
            arrFields = currentLine.Split(vbTab)

            ' The upper bound is inclusive and equals the number of Lang values up to
            ' END_OF_LANGUAGE, so every line needs at least that many columns plus one. A shorter
            ' line throws out of this method, leaving Result with only the lines before it.
            For index = FirstIndex To CInt(Lang.END_OF_LANGUAGE) + 1
                FoundFields.Add(arrFields(index))
            Next
            Result.Add(FoundFields)
        Next
    End Sub


    ''' <summary>
    ''' Builds a message key from an alarm code. The low byte picks the list entry and any higher
    ''' part is appended after DELIM. For example, 773 (0x0305) gives "Alarm_List_5||3", and 0 gives
    ''' ".....". Newer controller versions (NewerVersion) use the same key.
    ''' </summary>
    Public Shared Function GetAlarmMessage(ByVal AlarmCode As Integer, Optional ByVal NewerVersion As Boolean = False)
        Dim AlarmStr As String
        If AlarmCode = 0 Then
            AlarmStr = "....."
        Else
            ' Str puts a leading space before a non-negative number, which Trim removes, so 5
            ' becomes "Alarm_List_5" and not "Alarm_List_ 5".
            AlarmStr = $"Alarm_List_{Trim(Str(AlarmCode And &HFF))}"
        End If

        ' Fix truncates toward zero, so a negative code such as -1 gives low byte 255 and nothing
        ' appended, "Alarm_List_255".
        If Fix(AlarmCode / 256) <> 0 Then
            AlarmStr = $"{AlarmStr}{DELIM}{Fix(AlarmCode / 256)}"
        End If

        Return AlarmStr
    End Function

    ''' <summary>
    ''' Uses the low byte only and appends nothing for higher bits, and zero is not treated
    ''' specially: 773 gives "Alarm_List_5" and 0 gives "Alarm_List_0".
    ''' </summary>
    Public Shared Function GetElementAlarmMessage(ByVal AlarmCode As Integer, AlarmLanguage As Lang)
        Dim AlarmStr As String

        AlarmStr = $"Alarm_List_{Trim(Str(AlarmCode And &HFF))}"

        Return AlarmStr
    End Function

    ''' <summary>
    ''' Reads a value from Buff at Index into Data, or writes Data into Buff at Index, and advances
    ''' Index by the value's width. The kind of value comes from Data's runtime type, so callers
    ''' pass a placeholder of the wanted type, such as a Short, when reading. IsBigEndian reverses
    ''' the byte order on both reads and writes; otherwise bytes are taken in the order BitConverter
    ''' uses. Any exception is logged and swallowed, leaving Index where it was.
    ''' </summary>
    Public Shared Sub ElementConverter(ByRef Buff() As Byte, ByRef Data As Object, ByVal ConvertDirection As DataDirection, ByRef Index As Integer, ByVal IsBigEndian As Boolean)
        Try
            Dim dataArray As Byte()

            Dim DataSize As Integer

            ' An Index at or past the end gives Data as an Integer 0, whatever its type was, and
            ' leaves Index unchanged, so a caller reading past the end keeps getting zeros.
            If Index >= Buff.Length Then
                Data = 0
                Exit Sub
            End If

            If IsBigEndian Then
                If TypeOf (Data) Is Short Or TypeOf (Data) Is UInt16 Then
                    DataSize = 2
                ElseIf TypeOf (Data) Is Integer Or TypeOf (Data) Is UInt32 Then
                    DataSize = 4
                ElseIf TypeOf (Data) Is Single Then
                    DataSize = 4
                ElseIf TypeOf (Data) Is Byte Then
                    DataSize = 1
                End If
                ' A type not listed leaves DataSize at 0, so the array is empty and, on a read, no
                ' branch matches and Data and Index stay as they were.
                ReDim dataArray(DataSize - 1)

                If ConvertDirection = DataDirection.DATA_TO_PC Then
                    Dim j As Integer = 0
                    ' Bytes are copied from the highest position down into dataArray, turning the
                    ' buffer's big-endian order around for BitConverter. Example: bytes 12 34
                    ' (hex) at Index read as a Short give dataArray 34 12 and, on a little-endian
                    ' PC, the value 0x1234, 4660, with Index moved on by 2.
                    For i = Index + (DataSize - 1) To Index Step -1
                        dataArray(j) = Buff(i)
                        j += 1
                    Next
                    If TypeOf (Data) Is Short Then
                        Data = BitConverter.ToInt16(dataArray, 0)
                        Index = Index + 2
                    ElseIf TypeOf (Data) Is UInt16 Then
                        Data = BitConverter.ToUInt16(dataArray, 0)
                        Index = Index + 2
                    ElseIf TypeOf (Data) Is Integer Then
                        Data = BitConverter.ToInt32(dataArray, 0)
                        Index = Index + 4
                    ElseIf TypeOf (Data) Is UInt32 Then
                        Data = BitConverter.ToUInt32(dataArray, 0)
                        Index = Index + 4
                    ElseIf TypeOf (Data) Is Single Then
                        Data = BitConverter.ToSingle(dataArray, 0)
                        Index = Index + 4
                    ElseIf TypeOf (Data) Is Byte Then
                        Data = Buff(Index)
                        Index = Index + 1
                    End If
                Else    'PC to data
                    ' Late binding on the Object chooses the GetBytes overload from Data's runtime
                    ' type; the bytes are then written last to first, so on a little-endian PC the
                    ' Short 4660 is stored as 12 34 (hex).
                    dataArray = BitConverter.GetBytes(Data)

                    Dim j As Integer = 0
                    For i = DataSize - 1 To 0 Step -1
                        Buff(Index + j) = dataArray(i)
                        j += 1
                    Next
                    Index += DataSize
                End If

            Else

                ' Without reversal, BitConverter reads the bytes at Index directly in the
                ' machine's order.
                If ConvertDirection = DataDirection.DATA_TO_PC Then
                    If TypeOf (Data) Is Short Then
                        Data = BitConverter.ToInt16(Buff, Index)
                        Index = Index + 2
                    ElseIf TypeOf (Data) Is UInt16 Then
                        Data = BitConverter.ToUInt16(Buff, Index)
                        Index = Index + 2
                    ElseIf TypeOf (Data) Is Integer Then
                        Data = BitConverter.ToInt32(Buff, Index)
                        Index = Index + 4
                    ElseIf TypeOf (Data) Is UInt32 Then
                        Data = BitConverter.ToUInt32(Buff, Index)
                        Index = Index + 4
                    ElseIf TypeOf (Data) Is Single Then
                        Data = BitConverter.ToSingle(Buff, Index)
                        Index = Index + 4
                    ElseIf TypeOf (Data) Is Byte Then
                        Data = Buff(Index)
                        Index = Index + 1
                    End If
                Else    'PC to data

                    If TypeOf (Data) Is Short Or TypeOf (Data) Is UInt16 Then
                        DataSize = 2
                    ElseIf TypeOf (Data) Is Integer Or TypeOf (Data) Is UInt32 Then
                        DataSize = 4
                    ElseIf TypeOf (Data) Is Single Then
                        DataSize = 4
                    ElseIf TypeOf (Data) Is Byte Then
                        DataSize = 1
                    End If
                    ReDim dataArray(DataSize - 1)

                    dataArray = BitConverter.GetBytes(Data)

                    ' Only the first DataSize bytes of the GetBytes result are copied, in the
                    ' machine's order.
                    For i = 0 To DataSize - 1
                        Buff(Index + i) = dataArray(i)
                    Next
                    Index += DataSize
                End If
            End If
        Catch ex As Exception
            WriteErrorToFile("Utilities", "ElementConverter", 0, _
                             0, ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Same reading and writing as the little-endian branch of the overload above, but Index is
    ''' passed by value, so the caller's position is not moved and consecutive fields need their
    ''' offsets worked out by the caller. There is no end-of-buffer check; a position out of range
    ''' raises an exception that is logged and swallowed.
    ''' </summary>
    Public Shared Sub ElementConverter(ByRef Buff() As Byte, ByRef Data_Type As Object, ByVal ConvertDirection As DataDirection, ByVal Index As Integer)

        Dim temp As Integer
        Dim TempArr() As Byte
        Dim DataSize As Integer
        Try
            If ConvertDirection = DataDirection.DATA_TO_PC Then
                If TypeOf (Data_Type) Is Short Then
                    Data_Type = BitConverter.ToInt16(Buff, Index)
                ElseIf TypeOf (Data_Type) Is UInt16 Then
                    Data_Type = BitConverter.ToUInt16(Buff, Index)
                ElseIf TypeOf (Data_Type) Is Integer Then
                    Data_Type = BitConverter.ToInt32(Buff, Index)
                ElseIf TypeOf (Data_Type) Is UInt32 Then
                    Data_Type = BitConverter.ToUInt32(Buff, Index)
                ElseIf TypeOf (Data_Type) Is Single Then
                    Data_Type = BitConverter.ToSingle(Buff, Index)
                ElseIf TypeOf (Data_Type) Is Byte Then
                    Data_Type = Buff(Index)
                End If
            Else
                If TypeOf (Data_Type) Is Short Or TypeOf (Data_Type) Is UInt16 Then
                    DataSize = 2
                ElseIf TypeOf (Data_Type) Is Integer Or TypeOf (Data_Type) Is UInt32 Then
                    DataSize = 4
                ElseIf TypeOf (Data_Type) Is Single Then
                    DataSize = 4
                ElseIf TypeOf (Data_Type) Is Byte Then
                    DataSize = 1
                End If
                ReDim TempArr(DataSize - 1)
                TempArr = BitConverter.GetBytes(Data_Type)

                For temp = 0 To DataSize - 1
                    Buff(Index + temp) = TempArr(temp)
                Next
            End If
        Catch ex As Exception
            WriteErrorToFile("Utilities", "ElementConverter", 0, _
                             0, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Converts one field at Index and advances Index, always in the machine's byte order. Enum
    ''' values are handed to ElementConverterE, which converts through the underlying integer type.
    ''' Boolean is accepted as a one-byte field in both directions.
    ''' </summary>
    Public Shared Sub ElementConverterA(ByRef Buff() As Byte, ByRef Data_Type As Object, ByVal ConvertDirection As DataDirection, ByRef Index As Integer)
        Dim TempArr() As Byte
        Dim DataSize As Integer
        Try
            If Data_Type.GetType().IsEnum Then
                ElementConverterE(Buff, Data_Type, ConvertDirection, Index)
            Else
                If ConvertDirection = DataDirection.DATA_TO_PC Then

                    If TypeOf (Data_Type) Is Short Then
                        Data_Type = BitConverter.ToInt16(Buff, Index)
                        Index = Index + 2
                    ElseIf TypeOf (Data_Type) Is UInt16 Then
                        Data_Type = BitConverter.ToUInt16(Buff, Index)
                        Index = Index + 2
                    ElseIf TypeOf (Data_Type) Is Integer Then
                        Data_Type = BitConverter.ToInt32(Buff, Index)
                        Index = Index + 4
                    ElseIf TypeOf (Data_Type) Is UInt32 Then
                        Data_Type = BitConverter.ToUInt32(Buff, Index)
                        Index = Index + 4
                    ElseIf TypeOf (Data_Type) Is Single Then
                        Data_Type = BitConverter.ToSingle(Buff, Index)
                        Index = Index + 4
                    ElseIf TypeOf (Data_Type) Is Byte Then
                        Data_Type = Buff(Index)
                        Index = Index + 1
                    ElseIf Data_Type.GetType().Name = "Boolean" Then
                        Data_Type = Buff(Index)
                        Index = Index + 1
                    End If
                Else

                    If TypeOf (Data_Type) Is Short Or TypeOf (Data_Type) Is UInt16 Then
                        DataSize = 2
                    ElseIf TypeOf (Data_Type) Is Integer Or TypeOf (Data_Type) Is UInt32 Then
                        DataSize = 4
                    ElseIf TypeOf (Data_Type) Is Single Then
                        DataSize = 4
                    ElseIf TypeOf (Data_Type) Is Byte Or Data_Type.GetType().Name = "Boolean" Then
                        DataSize = 1
                    End If

                    ReDim TempArr(DataSize - 1)
                    ' For a Boolean, GetBytes yields one byte, 1 or 0, which matches the width of
                    ' 1 chosen above.
                    TempArr = BitConverter.GetBytes(Data_Type)

                    For i = 0 To DataSize - 1
                        Buff(Index + i) = TempArr(i)
                    Next
                    Index += DataSize
                End If
            End If
        Catch ex As Exception
            WriteErrorToFile("Utilities", "ElementConverterA", 0, _
                             0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Buffer the three-argument ElementConverterA is walking, compared by reference to tell a new
    ''' buffer from the one in progress.
    ''' </summary>
    Private Shared m_objRunningBuffer() As Byte
    ''' <summary>
    ''' Next position in m_objRunningBuffer. It is shared by every caller, so switching back and
    ''' forth between two buffers restarts each at 1.
    ''' </summary>
    Private Shared m_intRunningIndex As Integer

    ''' <summary>
    ''' Converts the tables' fields one after another without an index of their own: the first
    ''' field of a buffer sits at 1, after the command byte, and each call moves on by the field's
    ''' width. A new buffer, or a field that would run past its end, starts again at 1.
    ''' </summary>
    Public Shared Sub ElementConverterA(ByRef Buff() As Byte, ByRef Data_Type As Object, ByVal ConvertDirection As DataDirection)
        Dim width As Integer = 0
        ' ElementConverterB adds the field's width to a counter starting at 0, so width becomes 2,
        ' 4 or 1, or stays 0 for types it does not know.
        ElementConverterB(Data_Type, width)
        ' Len gives an enum's width, the same measure ElementConverterE moves Index by.
        If Data_Type IsNot Nothing AndAlso Data_Type.GetType().IsEnum Then width = Len(Data_Type)
        ' A Boolean or unknown type still counts as one byte, so the end-of-buffer test below
        ' stays meaningful.
        If width = 0 Then width = 1
        ' Example: with a 10-byte buffer already in progress at position 8, an Integer of width 4
        ' would reach 12, past 10, so the position goes back to 1 before converting.
        If Buff IsNot m_objRunningBuffer OrElse m_intRunningIndex + width > Buff.Length Then
            m_objRunningBuffer = Buff
            m_intRunningIndex = 1
        End If
        ' The shared index is passed ByRef, so the advance made by ElementConverterA is kept for
        ' the next call.
        ElementConverterA(Buff, Data_Type, ConvertDirection, m_intRunningIndex)
    End Sub

    ''' <summary>
    ''' Moves Index past a field of Data_Type's type without touching any buffer: 2 for Short and
    ''' UInt16, 4 for Integer, UInt32 and Single, 1 for Byte; other types, including Boolean and
    ''' enums, leave Index unchanged.
    ''' </summary>
    Public Shared Sub ElementConverterB(ByVal Data_Type As Object, ByRef Index As Integer)
        If TypeOf (Data_Type) Is Short Then
            Index = Index + 2
        ElseIf TypeOf (Data_Type) Is UInt16 Then
            Index = Index + 2
        ElseIf TypeOf (Data_Type) Is Integer Then
            Index = Index + 4
        ElseIf TypeOf (Data_Type) Is UInt32 Then
            Index = Index + 4
        ElseIf TypeOf (Data_Type) Is Single Then
            Index = Index + 4
        ElseIf TypeOf (Data_Type) Is Byte Then
            Index = Index + 1
        End If
    End Sub

    ''' <summary>
    ''' Converts an enum through its underlying integer type, chosen by the type's name. On a read,
    ''' Data_Type ends up holding a plain number of that type (an sbyte-based enum gets a Byte), no
    ''' longer the enum, and Index moves by Len of that number. Exceptions are not caught here;
    ''' through ElementConverterA they are logged there.
    ''' </summary>
    Public Shared Sub ElementConverterE(ByRef Buff() As Byte, ByRef Data_Type As Object, ByVal ConvertDirection As DataDirection, ByRef Index As Integer)
        Dim temp As Integer
        Dim TempArr() As Byte
        Dim DataSize As Integer
        Dim utp As Type = [Enum].GetUnderlyingType(Data_Type.GetType())

        If ConvertDirection = DataDirection.DATA_TO_PC Then
            Select Case utp.Name.ToLower()
                Case "byte"
                    Data_Type = Buff(Index)
                Case "sbyte"
                    Data_Type = Buff(Index)
                Case "int32"
                    Data_Type = BitConverter.ToInt32(Buff, Index)
                Case "uint32"
                    Data_Type = BitConverter.ToUInt32(Buff, Index)
                Case "int16"
                    Data_Type = BitConverter.ToInt16(Buff, Index)
                Case "uint16"
                    Data_Type = BitConverter.ToUInt16(Buff, Index)
            End Select
            Index = Index + Len(Data_Type)
        Else
            ReDim TempArr(Len(Data_Type) - 1)
            DataSize = Len(Data_Type)
            ' Writes the first Len(Data_Type) bytes of the GetBytes result in the machine's order,
            ' then advances Index by the same count.
            TempArr = BitConverter.GetBytes(Data_Type)

            For temp = 0 To DataSize - 1
                Buff(Index + temp) = TempArr(temp)
            Next
            Index += DataSize
        End If

    End Sub

#Region "Get Controller Commands Data"
    ''' <summary>
    ''' Loads the command table for a controller from ControllersCommands.DB, an XML file under
    ''' DBFolder whose root holds one element per controller type, each with one child per version.
    ''' Without a memory version the newest version at or below the controller's firmware number is
    ''' taken; with one, the element Version_n for the highest n not above it. The chosen element
    ''' goes into ControllerCommandsSet and is also returned; when none matches, or loading fails,
    ''' the caller's value comes back unchanged.
    ''' </summary>
    Shared Function GetControllerCommandsData(ByRef ControllerCommandsSet As XElement, ControlType As ControllerType, major As Short, minor As Short, revision As Short,
                                        memoryVersion As Integer)
        Dim xdoc As XElement = Nothing
        Dim versions As List(Of Integer) = Nothing
        Dim versionsString As List(Of String) = Nothing
        Dim versionToLoad As String = ""
        Dim isVersionExists As Boolean = False
        Dim matchVersions As IEnumerable(Of XElement)
        Dim DBFileName As String = modConsts.DBFolder & "ControllersCommands.DB"
        ' GetFullPath resolves a relative DBFolder against the current directory.
        DBFileName = Path.GetFullPath(DBFileName)

        ' For types in ALL_AC the revision is left out of the version number built below.
        If ALL_AC.Contains(ControlType) Then
            isVersionExists = True
        End If

        WriteLoggerFile("Utilities", "GetControllerCommandsData", 0, 0, $"ControlType={ControlType.ToString}, major={major}, minor={minor}, revision={revision} ")
        Try
            xdoc = XElement.Load(DBFileName)

            ' Controller types strictly between VIRTUAL_PLATINUM_CONTROLS_START and _END
            ' that report a memory version use the PLATINUM_PRO command tables.
            If ControlType > ControllerType.VIRTUAL_PLATINUM_CONTROLS_START And ControlType < ControllerType.VIRTUAL_PLATINUM_CONTROLS_END Then
                If memoryVersion > 0 Then
                    ControlType = ControllerType.PLATINUM_PRO
                End If
            End If

            ' Each version element's name loses its Version_ prefix and dots and is read as an
            ' integer, so Version_01.02.03 becomes 10203; a name that does not parse throws, and
            ' the whole lookup is logged and abandoned.
            versions = xdoc.Elements(ControlType.ToString).Elements().Select(Function(el) CInt(el.Name.ToString.Replace("Version_", "").Replace(".", ""))).ToList
            versionsString = xdoc.Elements(ControlType.ToString).Elements().Select(Function(el) el.Name.ToString).ToList
            versions.Sort()
            If memoryVersion < 1 Then
                ' Each part is written as two digits: major 1, minor 2, revision 3 give "010203",
                ' that is 10203. For ALL_AC types the revision part comes out empty, giving
                ' "0102", that is 102.
                versionToLoad = String.Format("{0:00}", major) + String.Format("{0:00}", minor) +
                             String.Format("{0:00}", IIf(isVersionExists, "", revision))

                Dim verFromDB As Integer = versionToLoad
                ' Going from the highest number down, the first version not above the request is
                ' taken; setting i to -1 ends the loop. With 10200 and 10300 on file, a request of
                ' 10203 settles on 10200.
                For i = versions.Count - 1 To 0 Step -1
                    If versions(i) <= verFromDB Then
                        versionToLoad = versionsString(i)
                        verFromDB = versions(i)
                        i = -1
                    End If
                Next

                matchVersions = From el In xdoc.Elements(ControlType.ToString).Elements()
                       Where (el.Name = versionToLoad)
                        Select el
            Else
                ' Tries Version_memoryVersion first and counts down to Version_0; setting index to
                ' 0 ends the loop after the first name found. With memoryVersion 5 and only
                ' Version_3 on file, 5 and 4 are tried and Version_3 is used.
                For index = memoryVersion To 0 Step -1
                    versionToLoad = "Version_" & index
                    ' The query is deferred and reads versionToLoad each time it runs, so the
                    ' Count below sees the last name set, which is the one found.
                    matchVersions = From el In xdoc.Elements(ControlType.ToString).Elements()
                           Where (el.Name = versionToLoad)
                            Select el
                    If matchVersions.Any() Then
                        index = 0
                    End If
                Next

            End If

            ' Only the first match is kept; with none, ControllerCommandsSet keeps the value the
            ' caller passed in.
            If matchVersions.Count > 0 Then
                ControllerCommandsSet = matchVersions(0)
            End If
            DisposeObject(matchVersions)

        Catch ex As Exception
            WriteErrorToFile("Utilities", "GetControllerCommandsData", 0, _
                             0, ex.ToString)
        End Try
        If versions IsNot Nothing Then versions.Clear()
        If versionsString IsNot Nothing Then versionsString.Clear()
        ' RemoveAll detaches the root's children, but the chosen version element keeps its own
        ' content, so the returned element stays usable.
        If xdoc IsNot Nothing Then xdoc.RemoveAll()
        DisposeObject(versions)
        DisposeObject(versionsString)
        DisposeObject(xdoc)

        Return ControllerCommandsSet
    End Function



#End Region

End Class
