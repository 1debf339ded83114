' Keeps one history table in step with its files on disk: the rows live in a DataTable saved as
' XML with its schema in TableName.dat, and a small info record (table name, last index, last load
' time, saved signature) is saved as JSON in DataInfoFileName.info.
' LoadAndValidateHistoryTableFiles reads the rows, checks them, and then reads the info record.
' Rows that fail the check, or a file that cannot be read, are written to .archived files and then
' both the table and the info are reset. Saving copies the caller's table into dtData, derives
' LastIndex from it, and writes both files. All these members need the constructor that takes a
' table name.
Imports System.IO
Imports System.Xml
Imports Newtonsoft.Json
Imports SelveMex.Classes.Core
Imports DalnoMex

Public Class clsMngIns_LoadedTableFilesData

    ''' <summary>
    ''' Marker value that, in a RecordIndex or growth-day column, makes a row invalid.
    ''' </summary>
    Private Const INVALID_DATA_VALUE As Integer = -999

    ''' <summary>
    ''' Folder for every file this class reads or writes. Loading fails while it is blank, and
    ''' saving creates it if it does not exist.
    ''' </summary>
    Public FilePath As String
    ''' <summary>
    ''' Base name of the .info file and of the archived info file. The constructor sets it to the
    ''' table name.
    ''' </summary>
    Public DataInfoFileName As String
    Private DataInfo As clsHistoryTableDataInfo
    Public dtData As DataTable

    ''' <summary>
    ''' Compared with SavedSignature in IsSignatureChanged.
    ''' </summary>
    Public CurrentTableSignature As String
    Public CurrentTableIndex As ULong

    ''' <summary>
    ''' Messages collect here across calls. Only LoadDataFile clears them.
    ''' </summary>
    Private lstError As List(Of String)

    Property TableName() As String
        Get
            Return DataInfo.TableName
        End Get
        Set(value As String)
            DataInfo.TableName = value
        End Set
    End Property

    Property SavedSignature() As String
        Get
            Return DataInfo.SavedSignature
        End Get
        Set(value As String)
            DataInfo.SavedSignature = value
        End Set
    End Property

    ''' <summary>
    ''' The info record stores a Long, and this property narrows it to Integer.
    ''' </summary>
    Property LastIndex() As Integer
        Get
            Return DataInfo.LastIndex
        End Get
        Set(value As Integer)
            DataInfo.LastIndex = value
        End Set
    End Property

    Property LastTimeLoaded() As DateTime
        Get
            Return DataInfo.LastTimeLoaded
        End Get
        Set(value As DateTime)
            DataInfo.LastTimeLoaded = value
        End Set
    End Property

    ReadOnly Property ErrorMsg() As String
        Get
            ' Returns an empty string when no error has been recorded, otherwise one message per
            ' line.
            Dim msgError As String = ""
            If (lstError.Count > 0) Then
                msgError = String.Join(vbNewLine, lstError)
            End If
            Return msgError
        End Get
    End Property

    ''' <summary>
    ''' Leaves DataInfo, dtData and lstError as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub


    Public Sub New(ByVal prmTableName)
        Me.DataInfo = New clsHistoryTableDataInfo(prmTableName)
        Me.dtData = New DataTable(prmTableName)
        Me.lstError = New List(Of String)

        ' The info file shares the table's name unless a caller sets this field afterwards.
        Me.DataInfoFileName = $"{prmTableName}"
        Me.CurrentTableSignature = ""
        Me.CurrentTableIndex = 0
    End Sub

    Public Function LoadAndValidateHistoryTableFiles() As Boolean
        Dim result As Boolean = True

        ' load the data file
        If LoadDataFile() Then
            ' LoadDataFile returns True when no .dat file exists, so a missing file reaches this
            ' check with an empty table, and an empty table passes.
            If ValidateHistoryTableDataLoaded() Then
                ' Set before LoadInfoFile. When an .info file exists, that call replaces DataInfo,
                ' so the value from the file takes the place of this timestamp.
                LastTimeLoaded = Now()
                LoadInfoFile()
            Else
                ' the history table data was corrupted: save the invalid data to an archive file for later analysis, 
                ' reset the table and continue
                SaveDataToFile(Nothing, True, True)
                ' The archive is written first, because ResetData empties dtData.
                ResetData()
                result = False
            End If
        Else
            SaveAndResetData()
            result = False
        End If

        Return result
    End Function

    Public Function LoadDataFile() As Boolean
        Dim result As Boolean = True
        Dim fileName As String = ""

        lstError.Clear()

        Try
            ' A blank name or folder gives False with no message in lstError.
            If String.IsNullOrWhiteSpace(TableName) Or String.IsNullOrWhiteSpace(FilePath) Then
                result = False
            Else
                fileName = System.IO.Path.Combine(FilePath, $"{TableName}.dat")

                ' load the table from file
                If File.Exists(fileName) Then
                    Utilities.WriteLoggerFile("clsMngIns_LoadedTableFilesData", "LoadDataFile", 0, 0, $"Read file: {fileName}.", 0, True, True, "", False, False, "", True)
                    Dim readerSettings As New XmlReaderSettings()
                    ' DTD processing is turned off and no resolver is set, so the XML reader will
                    ' not resolve external entities or DTDs.
                    readerSettings.DtdProcessing = DtdProcessing.Prohibit
                    readerSettings.XmlResolver = Nothing
                    Using reader As XmlReader = XmlReader.Create(fileName, readerSettings)
                        dtData.ReadXml(reader)
                    End Using
                End If
            End If

        Catch ex As Exception
            result = False
            lstError.Add($"The file {fileName} is currupted - failed to load it. error: { ex.ToString}")
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Without the copy flag, rows are checked in order and the first bad row stops the loop with
    ''' False. With the copy flag, result is set back to True at the start of each row, so each row
    ''' is judged on its own. Valid rows are copied into dtData, and the function returns True
    ''' unless an exception occurs. Example: RecordIndex values 5, 0, 7 in copy mode copy rows 5 and
    ''' 7 and leave LastIndex at 7. Without the flag, the check stops at the second row and returns
    ''' False.
    ''' </summary>
    Public Function ValidateHistoryTableDataLoaded(Optional prmDtData As DataTable = Nothing, Optional prmIsIgnoreInvalidData As Boolean = False, Optional prmIsCopyTableToObject As Boolean = False) As Boolean
        Dim result As Boolean = True
        Dim errorLine As String = ""

        ' Lets archive saves skip the check, so invalid data can still be written out.
        If prmIsIgnoreInvalidData = True Then
            Return True
        End If

        Try
            Dim recordIndex As Long = 0

            ' validate the history table data
            If prmDtData Is Nothing Then
                prmDtData = dtData
            End If

            For Each currRow As DataRow In prmDtData.Rows
                If prmIsCopyTableToObject Then
                    result = True
                End If
                ' check if the record contains a valid recqord index value
                If Not prmDtData.Columns.Contains("RecordIndex") Then
                    errorLine = "'Record Index' column is missing. The Data in the file will be ignored."
                    result = False
                Else
                    recordIndex = clsHelperMngStat_Convert.ChkNullInt(currRow("RecordIndex"))
                    ' Rows whose RecordIndex is 0 or the invalid data marker are rejected.
                    If recordIndex = INVALID_DATA_VALUE Or recordIndex = 0 Then
                        result = False
                        errorLine = "An invalid Record Index value found in the file. The Data in the file will be ignored."
                    End If
                End If

                If result = True Then
                    Dim columnName As String = ""
                    ' The first name found, in this order, is used as the growth-day column.
                    If prmDtData.Columns.Contains("GrowthDay") Then
                        columnName = "GrowthDay"
                    ElseIf prmDtData.Columns.Contains("GROWTH_DAY") Then
                        columnName = "GROWTH_DAY"
                    ElseIf prmDtData.Columns.Contains("Day") Then
                        columnName = "Day"
                    End If

                    If columnName = "" Then
                        result = False
                    End If

                    If result = True Then
                        If clsHelperMngStat_Convert.ChkNullInt(currRow(columnName)) = INVALID_DATA_VALUE Then
                            result = False
                            errorLine = "An invalid Growth Day value found in the file. The Data in the file will be ignored."
                        End If
                    Else
                        errorLine = "'Growth Day' column is missing. The Data in the file will be ignored."
                    End If
                End If

                If prmIsCopyTableToObject Then
                    If result Then
                        LastIndex = CInt(recordIndex)
                        Dim currentDataRow As DataRow = clsHelperMngStat_Convert.CopyPropertiesFromDataRowToDataRow(currRow, dtData)
                        dtData.Rows.Add(currentDataRow)
                    End If
                ElseIf result = False Then
                    Exit For
                End If
            Next

            ' In copy mode, rows that were skipped do not make the call fail, so no message
            ' reaches lstError.
            If prmIsCopyTableToObject Then
                result = True
            End If

            Exit Try
        Catch ex As Exception
            errorLine = ex.ToString
            result = False
        End Try

        If Not result Then
            lstError.Add(errorLine)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns a boxed Boolean. When the file does not exist it returns True and the current
    ''' DataInfo stays as it is.
    ''' </summary>
    Public Function LoadInfoFile() As Object
        Dim result As Boolean = True
        Dim fileName As String = Path.Combine(FilePath, $"{DataInfoFileName}.info")

        If File.Exists(fileName) Then
            Try
                Dim jsonStr As String = File.ReadAllText(fileName)
                ' Replaces the whole info object, including TableName, with what the JSON holds.
                Me.DataInfo = JsonConvert.DeserializeObject(Of clsHistoryTableDataInfo)(jsonStr)

                Utilities.WriteLoggerFile("clsMngIns_LoadedTableFilesData", "LoadInfoFile", 0, 0, $"Table {TableName} Info Loaded: PC Index: {DataInfo.LastIndex}, Table Signature: { DataInfo.SavedSignature}", 0, True, False, "", False, False, "", True)

            Catch ex As Exception
                result = False
                lstError.Add($"The file {fileName} is currupted - failed to load it. error: { ex.ToString}")
            End Try
        End If

        Return result
    End Function

    Public Sub SaveDataToFile(Optional prmDtData As DataTable = Nothing, Optional prmIsArchive As Boolean = False, Optional prmIsIgnoreInvalidData As Boolean = False)
        If prmDtData Is Nothing Then
            prmDtData = dtData
        End If
        Utilities.WriteLoggerFile("clsMngIns_LoadedTableFilesData", "SaveDataToFile", 0, 0, $"Save table {prmDtData.TableName} data", 0, True, False, "", False, False, "", True)

        Dim ext As String = "dat"

        If prmIsArchive Then
            ext = "archived"
        End If

        ' An empty table writes nothing, so neither the .dat nor the .info file is changed.
        If prmDtData IsNot Nothing And prmDtData.Rows.Count > 0 Then
            Try
                If ValidateHistoryTableDataLoaded(prmDtData, prmIsIgnoreInvalidData) Then
                    If Not Directory.Exists(FilePath) Then
                        Utilities.WriteLoggerFile("clsMngIns_LoadedTableFilesData", "SaveDataToFile", 0, 0, $"Create the {FilePath} folder", 0, True, False, "", False, False, "", True)
                        Directory.CreateDirectory(FilePath)
                    End If

                    ' Archive mode writes only the .archived file. It leaves dtData, LastIndex and
                    ' the info file alone.
                    If Not prmIsArchive Then
                        ' Outside archive mode dtData then holds a copy, so later changes to the
                        ' caller's table do not reach it.
                        dtData = prmDtData.Copy

                        LastTimeLoaded = Now()

                        ' LastIndex is taken from the last row, not the largest one. Rows with
                        ' RecordIndex 1, 9, 4 give 4.
                        LastIndex = clsHelperMngStat_Convert.ChkNullInt(dtData.Rows(dtData.Rows.Count - 1)("RecordIndex"))
                    End If

                    Utilities.WriteLoggerFile("clsMngIns_LoadedTableFilesData", "SaveDataToFile", 0, 0, $"Write XML to {Path.Combine(FilePath, $"{TableName}.{ext}")} file", 0, True, False, "", False, False, "", True)

                    ' The file name comes from TableName in the info record, not from the table
                    ' being written.
                    prmDtData.WriteXml(Path.Combine(FilePath, $"{TableName}.{ext}"), XmlWriteMode.WriteSchema)

                    If Not prmIsArchive Then
                        SaveInfoDataToFile()
                    End If
                Else
                    Utilities.WriteErrorToFile("clsMngIns_LoadedTableFilesData", "SaveDataToFile", 0, 0, "Invalid Data", 0, False, "", Nothing, 0, Nothing)
                    ' Recurses once: the ignore flag makes the check pass, so invalid rows go to
                    ' the .archived file instead of the .dat file.
                    SaveDataToFile(prmDtData, True, True)
                End If

            Catch ex As Exception
                lstError.Add(ex.ToString)
            End Try
        End If

    End Sub

    Private Sub SaveInfoDataToFile()
        Dim jsonStr As String = JsonConvert.SerializeObject(DataInfo)
        ' Overwrites the .info file with the current info record.
        File.WriteAllText(Path.Combine(FilePath, $"{DataInfoFileName}.info"), jsonStr)
    End Sub


    Function IsSignatureChanged() As Boolean
        Dim result As Boolean = False
        ' In Visual Basic, comparing strings with <> treats Nothing and an empty string as equal.
        If Me.SavedSignature <> Me.CurrentTableSignature Then
            Utilities.WriteLoggerFile("clsMngIns_LoadedTableFilesData", "IsSignatureChanged", 0, 0, $"SavedSignature: { Me.SavedSignature } CurrentTableSignature { Me.CurrentTableSignature}", 0, True, True, "", False, False, "", True)
            result = True
        End If

        Return result
    End Function

    Public Sub SaveAndResetData()
        ' Archiving runs first, so the archive file name still carries the signature that
        ' ResetData then clears.
        SaveDataToArchive()
        ResetData()
    End Sub

    Private Sub SaveDataToArchive()
        Try
            SaveDataToFile(, True)
            Dim jsonStr As String = JsonConvert.SerializeObject(DataInfo)

            ' The info archive is written even when the data archive was skipped because the table
            ' was empty.
            Dim fileName As String = $"{ DataInfoFileName}_info_{DataInfo.SavedSignature}.archived"
            File.WriteAllText(Path.Combine(FilePath, fileName), jsonStr)

        Catch ex As Exception
            lstError.Add($"Error while try to archive Data: { ex.ToString}")
        End Try
    End Sub

    Public Sub RemoveLastRow()
        ' The check matches the exact text, with the space.
        If TableName = "History View" Then
            Exit Sub
        End If
        If dtData.Rows.Count > 0 Then
            dtData.Rows.RemoveAt(dtData.Rows.Count() - 1)
            If LastIndex > 0 Then
                ' Decrements by one whatever RecordIndex the removed row held, and never goes
                ' below zero.
                LastIndex -= 1
            End If
        End If
    End Sub

    Private Sub ResetData()
        ' Clear removes the rows only. Reset also drops the columns, so the next ReadXml rebuilds
        ' the schema.
        dtData.Clear()
        If TableName = "HistoryView" Then
            dtData.Reset()
        End If
        ' Keeps TableName, so the file names stay the same after a reset.
        DataInfo.ResetData()
    End Sub

    ''' <summary>
    ''' The JSON shape of the .info file. The parameterless constructor lets JsonConvert create an
    ''' instance during deserialization.
    ''' </summary>
    Private Class clsHistoryTableDataInfo
        <JsonProperty("TableName")>
        Public TableName As String

        <JsonProperty("LastTimeLoaded")>
        Public LastTimeLoaded As DateTime

        <JsonProperty("LastIndex")>
        Public LastIndex As Long

        <JsonProperty("SavedSignature")>
        Public SavedSignature As String

        Public Sub New()

        End Sub
        Public Sub New(ByVal prmTableName)
            Me.TableName = New String(prmTableName)
            Me.SavedSignature = New String("")
            Me.LastIndex = 0
            Me.LastTimeLoaded = New DateTime
            ' Sets LastTimeLoaded to Nothing, which for a DateTime is its default value, the same
            ' as New DateTime.
            ResetData()
        End Sub

        Public Sub ResetData()
            Me.LastIndex = 0
            SavedSignature = ""
            LastTimeLoaded = Nothing
        End Sub

    End Class
End Class
