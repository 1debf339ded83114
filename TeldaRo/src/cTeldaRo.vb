' Writes a size-limited text log that opens with a machine-information banner, a per-module debug
' log, and an XML file of system messages. Each write first calls LoggerFileToBig, which also
' triggers ClearArchiveFolder on every hundredth call. A file at or above the limit is moved by
' MoveLoggerFileToArchive into the archive folder under a timestamped name, and WriteLogHeader
' then starts the main log with a fresh banner. The three public write methods share one lock
' object and swallow their exceptions, so a logging failure does not reach their caller.
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Text
Imports System.Xml


Public Class cTeldaRo

    ''' <summary>
    ''' Holds the full path of the active log, as built by the constructor or given to the FileName
    ''' property.
    ''' </summary>
    Private LoggerFileName As String
    Private SystemMsgFileName As String
    Private LoggerFilePath As String
    Private LoggerArchivePath As String
    ''' <summary>
    ''' Size limit in bytes; once a log reaches this length, it is archived before the next line is
    ''' written.
    ''' </summary>
    Private LoggerFileMaxLength As Long
    ''' <summary>
    ''' When False, WriteLoggerFile keeps only calls that pass write_anyway; WriteErrorToFile and
    ''' the XML message file ignore this flag.
    ''' </summary>
    Private LoggerActive As Boolean
    ''' <summary>
    ''' Set once by the full constructor, so every banner shows the application start time rather
    ''' than the rotation time, including banners written after a rotation.
    ''' </summary>
    Private m_strLoggerStartTime As String
    Private m_strAppVersion As String
    Private m_strSiteInfo As String
    ''' <summary>
    ''' ClearArchiveFolder deletes archive files whose last write is more than this many whole days
    ''' away from now.
    ''' </summary>
    Private m_intDaysToArchiveLogs As Integer

    Public Enum DEBUG_MODULES
        COLLECT
        SAVE_AND_LOAD_SETTING
        NONE
    End Enum

    Private encode As System.Text.Encoding = System.Text.Encoding.Default
    ''' <summary>
    ''' Name of the debug module log; the first non-empty DebugModule passed to WriteLoggerFile is
    ''' kept for the life of the instance.
    ''' </summary>
    Private m_strDebugModule As String = ""
    ''' <summary>
    ''' Shared by the three write methods, so size checks, archive moves and appends from different
    ''' threads run one at a time per instance.
    ''' </summary>
    Private m_objSyncLock As New Object
    ''' <summary>
    ''' Starts at 1, so the first archive scan happens on the hundredth ClearArchiveFolder call and
    ''' then on every hundredth call after that.
    ''' </summary>
    Private m_intArchiveCleanerCounter As Integer = 1

    Public Shared Function getStackTrace() As String
        ' The trace is captured here, so the returned text includes this method's own frame above
        ' its caller's.
        Dim st As New System.Diagnostics.StackTrace()
        Return st.ToString
    End Function


    ''' <summary>
    ''' Leaves the logger inactive with a 5,000,000-byte limit; the paths are not set, so they must
    ''' be assigned through the properties before the main log is written.
    ''' </summary>
    Public Sub New()
        LoggerActive = False
        LoggerFileMaxLength = 5000000
    End Sub

    Public Sub New(LoggerFileName As String, LoggerPath As String, LoggerArchivePath As String, DBPath As String, AppVersion As String, DaysToArchiveLogs As Integer, Optional MaxLoggerFileLength As Integer = 50000000)
        LoggerActive = False
        m_strLoggerStartTime = String.Concat("APPLICATION START:", DateTime.Now.ToLocalTime)
        m_intDaysToArchiveLogs = DaysToArchiveLogs
        Me.LoggerFilePath = LoggerPath
        ' LoggerPath and the file name are joined by plain concatenation, so LoggerPath needs its
        ' trailing separator.
        Me.LoggerFileName = LoggerPath & LoggerFileName
        Me.LoggerArchivePath = LoggerArchivePath
        Me.LoggerFileMaxLength = MaxLoggerFileLength
        ' DBPath is also joined without a separator.
        SystemMsgFileName = DBPath & "SystemMessage.xml"
        m_strAppVersion = AppVersion
        ' When the size limit is reported as reached, MoveLoggerFileToArchive archives the file
        ' and writes the banner itself; otherwise the banner is appended here.
        If LoggerFileToBig(LoggerFileName) Then
            MoveLoggerFileToArchive(LoggerFileName)
        Else
            WriteLogHeader()
        End If
    End Sub

    Public Property FileName() As String
        Get
            Return Me.LoggerFileName
        End Get
        Set(ByVal Value As String)
            Me.LoggerFileName = Value
        End Set
    End Property

    Public Property Path() As String
        Get
            Return Me.LoggerFilePath
        End Get
        Set(ByVal Value As String)
            Me.LoggerFilePath = Value
        End Set
    End Property

    Public Property Archive() As String
        Get
            Return Me.LoggerArchivePath
        End Get
        Set(ByVal Value As String)
            Me.LoggerArchivePath = Value
        End Set
    End Property

    Public Property FileMaxLength() As Integer
        Get
            Return Me.LoggerFileMaxLength
        End Get
        Set(ByVal Value As Integer)
            Me.LoggerFileMaxLength = Value
        End Set
    End Property

    Public Property ActivateLogger() As Boolean
        Get
            Return Me.LoggerActive
        End Get
        Set(ByVal Value As Boolean)
            Me.LoggerActive = Value
        End Set
    End Property

    Public Property SiteInfo() As String
        Get
            Return Me.m_strSiteInfo
        End Get
        Set(ByVal value As String)
            Me.m_strSiteInfo = value
        End Set
    End Property

    Public Sub WriteErrorToSystemMessageFile(Optional ByVal tblName As String = "", Optional ByVal eventMsg As String = "", Optional ByVal errorMsg As String = "", Optional ByVal growthDay As Integer = 0, Optional ByVal controllerID As Integer = 0)
        ' The timestamp is taken before waiting for the lock, so it records when the call was
        ' made, not when the entry is written.
        Dim time As String = DateTime.Now.ToString
        SyncLock m_objSyncLock
            Try
                ' A missing file is first created as an XML document holding only an empty
                ' Messages root, which CreateElement appends to.
                If Not System.IO.File.Exists(SystemMsgFileName) Then
                    Dim xmlWrite As XmlTextWriter = New XmlTextWriter(SystemMsgFileName, Encoding.UTF8)
                    xmlWrite.WriteStartDocument(True)
                    xmlWrite.Formatting = Formatting.Indented
                    xmlWrite.Indentation = 2
                    xmlWrite.WriteStartElement("Messages")
                    xmlWrite.WriteEndElement()
                    xmlWrite.WriteEndDocument()
                    xmlWrite.Close()
                    CreateElement(time, growthDay.ToString(), controllerID.ToString(), tblName, eventMsg, errorMsg)
                Else
                    CreateElement(time, growthDay.ToString(), controllerID.ToString(), tblName, eventMsg, errorMsg)
                End If
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Loads the whole message file, appends one Message element whose six attributes carry the
    ''' call's values, and saves the file back. Each entry therefore rewrites the entire file, and
    ''' the cost grows with the file's size. If the root is not named Messages, the indexer returns
    ''' Nothing, AppendChild throws, and the caller's handler drops the entry.
    ''' </summary>
    Private Sub CreateElement(ByVal mili As String, ByVal growthDay As String, ByVal controllerID As String, ByVal tblName As String, ByVal eventMsg As String, ByVal errorMsg As String)
        Dim xmlDoc As XmlDocument = New XmlDocument()
        Dim xmlElem As XmlElement

        Dim xmlNode As XmlElement
        xmlDoc.Load(SystemMsgFileName)

        xmlElem = xmlDoc.CreateElement("Message")

        xmlElem.SetAttribute("Event_Date", mili)
        xmlElem.SetAttribute("Growth_Day", growthDay)
        xmlElem.SetAttribute("Controller_ID", controllerID)
        xmlElem.SetAttribute("Table_Name", tblName)
        xmlElem.SetAttribute("Event_Message", eventMsg)
        xmlElem.SetAttribute("Error_Message", errorMsg)

        ''Finally we’ll append the newly created elements to the root of the XML
        xmlNode = xmlDoc("Messages")
        xmlNode.AppendChild(xmlElem)
        xmlDoc.Save(SystemMsgFileName)
    End Sub

    ''' <summary>
    ''' Error lines bypass the LoggerActive check and are prefixed with ERROR MSG:. The main log is
    ''' archived first if it is at the limit; the copy in the DebugModule file is appended without a
    ''' size check.
    ''' </summary>
    Public Sub WriteErrorToFile(ByVal log_str As String, Optional ByVal DebugModule As String = "")
        SyncLock m_objSyncLock
            Try
                If LoggerFileToBig(LoggerFileName) Then
                    MoveLoggerFileToArchive(LoggerFileName)
                End If
                ' Resets the shared encoding to the platform default, which later WriteLoggerFile
                ' calls also use.
                encode = System.Text.Encoding.Default
                FileIO.FileSystem.WriteAllText(FileName, "ERROR MSG: " & log_str & System.Environment.NewLine, True, encode)
                If Not String.IsNullOrEmpty(DebugModule) Then
                    FileIO.FileSystem.WriteAllText(LoggerFilePath & "\" & DebugModule.ToString() & ".log", "ERROR MSG: " & log_str & System.Environment.NewLine, True, encode)

                End If

            Catch ex As Exception

            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Writes to one destination per call: the main log when WriteToDebugModuleOnly is False,
    ''' otherwise the debug module log. If no module name has been recorded yet, nothing is written.
    ''' For example, a first call with COLLECT and a later call with SAVE_AND_LOAD_SETTING both
    ''' write to COLLECT.log under LoggerFilePath.
    ''' </summary>
    Public Sub WriteLoggerFile(ByVal log_str As String, Optional ByVal write_anyway As Boolean = False, Optional ByVal DebugModule As String = "", Optional ByVal WriteToDebugModuleOnly As Boolean = False)
        SyncLock m_objSyncLock
            If Not LoggerActive AndAlso Not write_anyway Then
                Exit Sub
            End If
            Try
                ' The main log is size-checked even when only the module log will be written.
                If LoggerFileToBig(LoggerFileName) Then
                    MoveLoggerFileToArchive(LoggerFileName)
                End If
                If String.IsNullOrEmpty(m_strDebugModule) AndAlso Not String.IsNullOrEmpty(DebugModule) Then
                    m_strDebugModule = DebugModule
                End If
                If Not WriteToDebugModuleOnly Then
                    FileIO.FileSystem.WriteAllText(FileName, log_str & System.Environment.NewLine, True, encode)
                End If
                If WriteToDebugModuleOnly Then
                    If Not String.IsNullOrEmpty(m_strDebugModule) Then
                        ' The module log gets its own size check, but its archive takes the same
                        ' ProductName-and-time name as main-log archives, and the fresh banner
                        ' goes to the main log.
                        If LoggerFileToBig(LoggerFilePath & "\" & m_strDebugModule & ".log") Then
                            MoveLoggerFileToArchive(LoggerFilePath & "\" & m_strDebugModule & ".log")
                        End If
                        FileIO.FileSystem.WriteAllText(LoggerFilePath & "\" & m_strDebugModule & ".log", log_str & System.Environment.NewLine, True, encode)
                    End If
                End If
            Catch ex As Exception

            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Forces an archive of the main log regardless of its size, followed by a fresh banner.
    ''' </summary>
    Public Sub ResetLogger()
        MoveLoggerFileToArchive(LoggerFileName)
    End Sub

    ''' <summary>
    ''' Returns True once the length is at or above LoggerFileMaxLength; for example, a
    ''' 5,000,000-byte file against a 5,000,000 limit is too big. A missing file or any I/O error
    ''' counts as not too big. Because every write passes through here, this method also drives the
    ''' periodic archive cleanup.
    ''' </summary>
    Private Function LoggerFileToBig(ByVal LogFile As String) As Boolean
        ClearArchiveFolder()
        Try
            If Not System.IO.File.Exists(LogFile) Then Return False
            Dim logInfoTmp As New FileInfo(LogFile)
            If logInfoTmp.Length < LoggerFileMaxLength Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves LogFile into the archive folder, creating the folder if needed, then appends a new
    ''' banner to the main log. On any failure it returns False, appends the exception text to
    ''' loglog.log in the log folder, and leaves the file where it was.
    ''' </summary>
    Private Function MoveLoggerFileToArchive(ByVal LogFile As String) As Boolean
        Try
            Dim newLogFile As String = ""
            Dim logInfoTmp As New FileInfo(LogFile)

            If Not System.IO.Directory.Exists(Archive) Then
                System.IO.Directory.CreateDirectory(Archive)
            End If

            Dim archiveFiles As Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(Archive)
            Dim archiveFilesArr(archiveFiles.Count) As String
            Dim Files As Integer = 1
            archiveFiles.CopyTo(archiveFilesArr, 0)
            For Each File As String In archiveFiles
                logInfoTmp = New FileInfo(File)
                If logInfoTmp.Name.Contains(My.MyApplication.Application.Info.ProductName) Then
                    Files = Files + 1
                    If System.IO.File.Exists(Archive & "\" & My.MyApplication.Application.Info.ProductName & "_" & Files & ".Log") Then
                        Files = Files + 1
                    End If
                End If
            Next
            Dim currentTime As Date = Date.Now
            currentTime = currentTime.ToLocalTime
            ' Slashes, spaces and colons in the local time's default string are replaced by
            ' underscores so the text fits a file name. Two archives made while this string is
            ' unchanged get the same target name; File.Move then throws and the False path is
            ' taken.
            newLogFile = currentTime.ToString.Replace("/", "_").Replace(" ", "_").Replace(":", "_")

            System.IO.File.Move(New FileInfo(LogFile).FullName, Me.Archive & "\" & My.MyApplication.Application.Info.ProductName & "_" & newLogFile & ".Log")
            WriteLogHeader()
            Return True
        Catch ex As Exception
            FileIO.FileSystem.WriteAllText(LoggerFilePath & "\loglog.log", "MoveLoggerFileToArchive" & System.Environment.NewLine & ex.ToString() & System.Environment.NewLine, True, encode)

            Return False
        End Try
    End Function

    Private Function LogIsEmpty() As Boolean
        If Not System.IO.File.Exists(Me.LoggerFileName) Then Return False
        Dim logInfoTmp As New FileInfo(Me.LoggerFileName)
        If logInfoTmp.Length = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Appends a banner to the main log: two star rules, the centred start line, two more rules,
    ''' the centred section titles, one row per name and value, then two closing rules, all indented
    ''' by three tabs. Each platform query sits in its own Try, so a failing query leaves only its
    ''' own value empty.
    ''' </summary>
    Private Sub WriteLogHeader()
        Dim architecture = " 32"
        Dim infoStrList As New List(Of String)

        Dim headerIndenter As String = New String("*"c, 144)
        Dim childLine As String = New String("-"c, 31)

        Dim childIndenter As String = New String("*"c, 20)
        Dim directoryLevel As String = New String(CChar(vbTab), 3)
        Dim header As String = String.Format("{0}{1}{2}{0}{1}{2}", directoryLevel, headerIndenter, System.Environment.NewLine)
        Dim OSName As String = ""
        Dim OSVersion As String = ""
        Dim dotnetVersion As String = ""
        Dim UserName As String = ""

        Try

            Try
                OSName = My.Computer.Info.OSFullName
            Catch ex As Exception
            End Try

            Try
                If Environment.Is64BitOperatingSystem = True Then
                    architecture = " 64"
                End If
            Catch
            End Try

            Try
                UserName = System.Environment.UserName
            Catch
            End Try

            Try
                OSVersion = System.Environment.OSVersion.ToString
            Catch
            End Try
            Try
                dotnetVersion = System.Environment.Version.ToString
            Catch
            End Try
            architecture = architecture + " Bit Machine"

            Dim systemInfoTitles = New List(Of String) From {m_strLoggerStartTime, childLine, "System & Environment Info", childLine}

            ' Values pair with systemInfoNames by index, so both lists must keep the same order
            ' and length; the memory figures are raw byte counts.
            Dim systemInfoValues As New List(Of String) From {
                                       System.Environment.MachineName,
                                       My.Computer.Info.TotalPhysicalMemory.ToString,
                                       My.Computer.Info.AvailablePhysicalMemory.ToString,
                                       System.Environment.WorkingSet.ToString,
                                       OSName + architecture,
                                       OSVersion,
                                       dotnetVersion,
                                       UserName,
                                       m_strAppVersion,
                                       Me.Path}

            Dim systemInfoNames As New List(Of String) From {
                          "Computer Name",
                          "Total Physical Memory",
                          "Available Physical Memory",
                          "Application Memory Allocated",
                          "OS",
                          "OS Version",
                          "Dot Net Framework Version",
                          "User Name",
                          "App Version",
                          "Log Folder"}


            Dim laneStr As String = ""
            Dim longestFullLine As String = ""
            Dim biggestValuesLen As Integer = 0
            Dim biggestNamesLen As Integer = 0
            Dim biggestLine As Integer = 0

            ' Each column width is its longest entry plus 4; for example, Available Physical
            ' Memory has 25 characters, which gives a name column of 29.
            For i = 0 To systemInfoValues.Count - 1
                If biggestValuesLen < systemInfoValues.Item(i).Length + 4 Then
                    biggestValuesLen = systemInfoValues.Item(i).Length + 4
                End If
                If biggestNamesLen < systemInfoNames.Item(i).Length + 4 Then
                    biggestNamesLen = systemInfoNames.Item(i).Length + 4

                End If
            Next

            For i = 0 To systemInfoValues.Count - 1
                ' laneStr is only measured: biggestLine becomes the widest name-colon-value row
                ' plus 8, the width that the titles are centred in.
                laneStr = String.Format("{0,-" & biggestNamesLen & "}:{1,-" & biggestValuesLen & "}", systemInfoNames.Item(i), systemInfoValues.Item(i))

                ' Each row is three tabs, a 20-star prefix padded to 24, the padded name, a colon,
                ' the padded value, and a closing 20 stars.
                longestFullLine = longestFullLine & String.Format("{4}{3,-24}{0,-" & biggestNamesLen & "}:{1,-" & biggestValuesLen & "}{3}{2}", systemInfoNames.Item(i), systemInfoValues.Item(i), System.Environment.NewLine, childIndenter, directoryLevel)

                If (biggestLine < laneStr.Length + 8) Then
                    biggestLine = laneStr.Length + 8
                End If
            Next
            Dim marginValues As Integer = 0
            For i = 0 To systemInfoTitles.Count - 1
                ' Half the spare width goes before the title: with biggestLine 80 and a
                ' 25-character title, the margin is 27, so the star prefix is padded to 47 and the
                ' title to 49.
                marginValues = (biggestLine - systemInfoTitles.Item(i).Length) \ 2
                Try
                    ' For a title at least 42 characters wider than biggestLine, the margin falls
                    ' below -20, the prefix width turns negative, and the alignment text becomes
                    ' malformed; String.Format then throws and only that title line is left out.
                    header = header & String.Format("{0}{1,-" & childIndenter.Length + marginValues & "}{2,-" & biggestLine - marginValues - 4 & "}{1}{3}", directoryLevel, childIndenter, systemInfoTitles.Item(i), System.Environment.NewLine)
                Catch
                End Try
                ' The start line, title 0, gets its own pair of star rules, which separate it from
                ' the section titles.
                If (i = 0) Then
                    header = header & String.Format("{0}{1}{2}{0}{1}{2}", directoryLevel, headerIndenter, System.Environment.NewLine)
                End If
            Next
            header = header & longestFullLine & String.Format("{0}{1}{2}{0}{1}{2}", directoryLevel, headerIndenter, System.Environment.NewLine)

            ' The banner is appended, so a banner written at construction follows any existing
            ' content of a log that is still under the limit.
            FileIO.FileSystem.WriteAllText(Me.FileName, header & System.Environment.NewLine, True, encode)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ClearArchiveFolder()
        ' Only every hundredth call scans the folder; the other calls just advance the counter,
        ' which keeps the directory listing out of most writes.
        If m_intArchiveCleanerCounter < 100 Then
            m_intArchiveCleanerCounter += 1
            Exit Sub
        Else
            m_intArchiveCleanerCounter = 1
        End If
        Dim tmpfile As IO.FileInfo = Nothing
        Dim tmpFileDate As Date = Nothing
        Try
            ' Inside the Try: before the first archive move the folder does not exist yet.
            Dim archiveFiles As Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(Archive)
            For Each File As String In archiveFiles
                tmpfile = New FileInfo(File)
                tmpFileDate = tmpfile.LastWriteTime
                ' The day difference is truncated and made absolute, so with a 7-day setting a
                ' file 7.9 days old is kept and one 8.1 days old is deleted. Every file in the
                ' archive folder is judged this way, not only log archives.
                If Math.Abs(Simulate.DateDiff(Simulate.DateInterval.Day, Date.Now, tmpFileDate)) > m_intDaysToArchiveLogs Then
                    System.IO.File.Delete(tmpfile.FullName)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
End Class
