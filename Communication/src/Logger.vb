Imports System.IO

Public Class Logger
    Public Property LoggerFileName As String = Path.Combine(My.Application.Info.DirectoryPath, "Communication.log")
    Public Property m_strLoggerPath As String = My.Application.Info.DirectoryPath
    Public Property LoggerMaxSize As Integer = 5000000  ' 5 MG
    Private m_objTextEncoding As System.Text.Encoding = System.Text.Encoding.Default
    ''' <summary>
    ''' The archive folder is fixed from the default path when the object is created, so setting
    ''' LoggerPath later does not change where old logs are moved.
    ''' </summary>
    Private m_strLoggerArchive As String = m_strLoggerPath + "\Archive"

    ''' <summary>Property for set the logging location</summary>
    ''' <value>Save the logging file in the passed location</value>
    ''' <remarks>If the logging file location is not configure it will default to the execution location, please note that the executing code must have write priviliges to the logging file location</remarks>
    Public Property LoggerPath() As String
        Get
            LoggerPath = m_strLoggerPath
        End Get
        Set(ByVal value As String)
            ' The file name, the default or a custom one, is kept in the new folder, with or
            ' without a trailing backslash: "C:\Logs" gives "C:\Logs\Communication.log".
            If value.LastIndexOf("\"c) <> value.Length - 1 Then 'Add the "\" char if missing
                value = value & "\"
            End If

            LoggerFileName = value & Path.GetFileName(LoggerFileName)           'set the file name

            m_strLoggerPath = value                                                ' Set the logging file location
        End Set
    End Property

    ''' <summary>
    ''' Write Error Message to the log file
    ''' </summary>
    ''' <param name="module_nm">Optional Parm, relevant Module Name (Default = "")</param>
    ''' <param name="func_nm">Optional Parm, relevant Function Name (Default = "")</param>
    ''' <param name="control_num">Optional Parm, relevant User User_name (Default = "")</param>
    ''' <param name="table_number">Optional Parm, 1 if Following tables error, -1 if last table error (Default = 0)</param>
    ''' <param name="log_str">Optional Parm, Error description (Default = "")</param>
    ''' <remarks></remarks>
    Friend Sub WriteErrorToLog(Optional ByVal module_nm As String = "", Optional ByVal func_nm As String = "", Optional ByVal control_num As Byte = 0, Optional ByVal table_number As Integer = 0, Optional ByVal log_str As String = "", Optional ByVal attempt As Integer = 0)
        ' Rotation is checked before each append, so the file can end up larger than LoggerMaxSize
        ' by one message.
        If LoggerFileToBig() = True Then
            MoveLoggerFileToArchive()
        End If
        Dim err_msg As String = ""
        ' Milliseconds are not zero padded, so 7 ms prints as ":7".
        Dim Millisec As String = ":" & Now.Millisecond.ToString
        ' Write failures are dropped here, so a logging error never reaches the caller.
        Try 'Maybe at this step the log file was not open for write propose in this case the functin will stop
            err_msg = "[ERROR MSG:]," & "[Date: " & My.Computer.Clock.LocalTime & Millisec & "]"
            If module_nm <> "" Then err_msg = err_msg & ",[Module: " & module_nm & "],"
            If func_nm <> "" Then err_msg = err_msg & ",[Function: " & func_nm & "],"
            If control_num > 0 Then err_msg = err_msg & ",[House: " & CStr(control_num) & "],"
            If table_number > 0 Then err_msg = err_msg & ",[Table: " & CStr(table_number) & "],"
            err_msg = err_msg & ",[" & log_str & "],"
            If attempt > 0 Then err_msg = err_msg & ",[Attempt: " & CStr(attempt) & "],"
            My.Computer.FileSystem.WriteAllText(LoggerFileName, err_msg & vbCrLf, True, m_objTextEncoding)

        Catch ex As Exception

        End Try
    End Sub

    Friend Sub WriteInfoToLog(Optional ByVal module_nm As String = "", Optional ByVal func_nm As String = "", Optional ByVal control_num As Byte = 0, Optional ByVal table_number As Integer = 0, Optional ByVal log_str As String = "", Optional ByVal attempt As Integer = 0, Optional ByVal write_anyway As Boolean = False, Optional WriteToDebugModuleOnly As Boolean = False, Optional ByVal EmphasisMsg As Boolean = False)
        If LoggerFileToBig() = True Then
            MoveLoggerFileToArchive()
        End If
        Dim info_msg As String = "[INFO MSG:] "
        Dim Millisec As String = ":" & Now.Millisecond.ToString
        Try

            If EmphasisMsg Then
                log_str = vbCrLf & "**************************************************************************************" & vbCrLf & "************              " & log_str & "              ************" & vbCrLf & "**************************************************************************************" & vbCrLf

            End If
            ' A fixed 12-hour format with milliseconds, unlike error lines, which use the default
            ' clock text.
            info_msg = info_msg & "[Date: " & My.Computer.Clock.LocalTime.ToString("MM/dd/yyyy hh:mm:ss.fff tt") & "]"
            If module_nm <> "" Then info_msg = info_msg & ",[Module: " & module_nm & "]"
            If func_nm <> "" Then info_msg = info_msg & ",[Function: " & func_nm & "]"
            If control_num > 0 Then info_msg = info_msg & ",[House: " & CStr(control_num) & "]"
            If table_number > 0 Then info_msg += ",[Table: " & IIf(table_number = 0, "", table_number) & "]"

            info_msg = info_msg & ", " & log_str
            If attempt > 0 Then info_msg = info_msg & ",[Attempt: " & CStr(attempt) & "]"

            My.Computer.FileSystem.WriteAllText(LoggerFileName, info_msg & vbCrLf, True, m_objTextEncoding)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A missing file counts as not too big. The limit is inclusive: exactly 5,000,000 bytes
    ''' triggers a move.
    ''' </summary>
    Private Function LoggerFileToBig() As Boolean
        If My.Computer.FileSystem.FileExists(LoggerFileName) = False Then
            Return False
        Else
            Dim objFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(LoggerFileName)
            If objFileInfo.Length >= LoggerMaxSize Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns False on any failure, and the log file then stays where it is.
    ''' </summary>
    Private Function MoveLoggerFileToArchive() As Boolean
        Try
            Dim objLoggerFileInfo As System.IO.FileInfo
            objLoggerFileInfo = My.Computer.FileSystem.GetFileInfo(LoggerFileName)

            If My.Computer.FileSystem.DirectoryExists(m_strLoggerArchive) = False Then
                My.Computer.FileSystem.CreateDirectory(m_strLoggerArchive)
            End If

            ' The next archive number starts at one more than the count of files named with
            ' "Communication_", and is raised past any number already taken. With two archives
            ' the next is Communication_3.Log.
            Dim objFileList As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(m_strLoggerArchive)
            Dim intFileCounter As Integer = 1
            For Each strFile As String In objFileList
                If strFile.Contains("Communication_") Then
                    intFileCounter += 1
                End If
            Next

            Do While My.Computer.FileSystem.FileExists(m_strLoggerArchive + "\Communication_" & intFileCounter & ".Log")
                intFileCounter += 1
            Loop

            ' If the move fails, the function returns False and the log file stays where it is.
            objLoggerFileInfo.MoveTo(m_strLoggerArchive + "\Communication_" & intFileCounter & ".Log")
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
