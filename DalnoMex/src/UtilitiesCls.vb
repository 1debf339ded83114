' Static helpers for a controller-management program. They turn a collection-interval setting into
' milliseconds, seconds, hours or a future Date, and pack and unpack dates stored as 16-bit
' day/month/year bit fields, with either a 2000-based or a DOS 1980-based year. They also convert
' between signed and unsigned byte and short values and hex strings, move, copy or delete files by
' pattern, and create and read XML settings files. The methods keep no shared state, and most
' catch their own exceptions and report them through WriteErrorToFile instead of throwing. The
' longer LoadHouseSettingFromFile overload finds one house's Controller element and passes its
' attributes to CheckSettingSelectedControllerInfo to confirm the settings fit the selected
' controller's type and version.
Option Explicit On
Imports System
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.IO
Imports System.IO.Ports
Imports System.Net.Mail
Imports System.management
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml.XPath
Imports log4net

Partial Public Class Utilities

    ''' <summary>
    ''' Maps an interval enum to a length, then returns it as a number or a date according to
    ''' returnFormat. Seconds starts at 60 and is multiplied by the interval's minute count, and
    ''' iHours holds the same span in hours. For example, Fifteen_Minutes gives 900 seconds and 0.25
    ''' hours, so InMiliSecoconds yields 900000. The result is Object because it may be an Integer,
    ''' a Single, a Date or Nothing.
    ''' </summary>
    Public Shared Function ConvertCollectTimeResulotion(ByVal TimeIntervals As COLLECT_RESULOTION, ByVal returnFormat As COLLECT_RESULOTION_TIME_FORMAT, ByVal referenceTime As REFERENCE_TIME, Optional ByVal selectTime As Date = Nothing, Optional ByVal ReturnValueAsDate As Boolean = True) As Object
        Dim Seconds As Integer = 60
        Dim iHours As Single
        Dim dtNow As Date = Now
        Dim result As Object = 0


        Select Case TimeIntervals
            Case COLLECT_RESULOTION.One_Minute
                Seconds *= 1
                iHours = 1 / 60
            Case COLLECT_RESULOTION.Five_Minutes
                Seconds *= 5
                iHours = 5 / 60
            Case COLLECT_RESULOTION.Ten_Minutes
                Seconds *= 10
                iHours = 10 / 60
            Case COLLECT_RESULOTION.Fifteen_Minutes
                Seconds *= 15
                iHours = 15 / 60
            Case COLLECT_RESULOTION.Thirty_Minutes
                Seconds *= 30
                iHours = 30 / 60
            Case COLLECT_RESULOTION.One_Hour
                Seconds *= 60
                iHours = 1
            Case COLLECT_RESULOTION.Two_Hours
                Seconds *= 120
                iHours = 2
            Case COLLECT_RESULOTION.Four_Hours
                Seconds *= 240
                iHours = 4
            Case COLLECT_RESULOTION.Eight_Hours
                Seconds *= 480
                iHours = 8
            Case COLLECT_RESULOTION.Ten_Hours
                Seconds *= 600
                iHours = 10
            Case COLLECT_RESULOTION.Twelve_Hours
                Seconds *= 720
                iHours = 12
            Case COLLECT_RESULOTION.OnceADay
                Seconds *= 1440
                iHours = 24
            ' Any unlisted interval falls back to one day, the same as OnceADay.
            Case Else
                Seconds *= 1440
                iHours = 24
        End Select
        Select Case returnFormat
            Case COLLECT_RESULOTION_TIME_FORMAT.InMiliSecoconds
                result = Seconds * 1000
            Case COLLECT_RESULOTION_TIME_FORMAT.InSecoconds
                result = Seconds
            Case COLLECT_RESULOTION_TIME_FORMAT.InHour
                result = iHours
            ' For InTime the interval is added to a reference point; for example, One_Hour gives
            ' 01:00 today with Midnight and 13:00 today with Noon.
            Case COLLECT_RESULOTION_TIME_FORMAT.InTime

                Select Case referenceTime
                    Case REFERENCE_TIME.Customize
                        ' Customize needs selectTime; when the caller leaves it at Nothing, the
                        ' result stays Nothing.
                        result = Nothing
                        If selectTime <> Nothing Then
                            result = DateAdd(DateInterval.Second, Seconds, selectTime)
                        End If
                    Case REFERENCE_TIME.Midnight
                        result = DateAdd(DateInterval.Second, Seconds, New Date(dtNow.Year, dtNow.Month, dtNow.Day, 0, 0, 0))
                    Case REFERENCE_TIME.Noon
                        result = DateAdd(DateInterval.Second, Seconds, New Date(dtNow.Year, dtNow.Month, dtNow.Day, 12, 0, 0))
                    Case REFERENCE_TIME.Now
                        result = DateAdd(DateInterval.Second, Seconds, Now)
                End Select
        End Select

        ' Because ReturnValueAsDate defaults to True, the numeric formats are also turned into a
        ' Date by adding the numeric result to Now as seconds, so callers that want the raw number
        ' must pass False. InTime results are already dates and skip this step.
        If returnFormat <> COLLECT_RESULOTION_TIME_FORMAT.InTime And ReturnValueAsDate Then
            result = DateAdd(DateInterval.Second, result, Now)
        End If


        Return result

    End Function

    'Converting int date to date that MSSQL sems to understand
    Public Shared Function FromIntToDate(ByRef Num As Short) As Date
        Dim iDay As Short
        Dim iMonth As Short
        Dim iYear As Short


        ' Packed layout: bits 0-4 hold the day, bits 5-8 the month and bits 9-15 the years since
        ' 2000, so 10991 = 21<<9 + 7<<5 + 15 decodes to 15 July 2021. Masking with 127 keeps the
        ' year right even when the top bit makes Num negative. Nothing is validated, so a zero or
        ' out-of-range month or day makes the Date constructor throw.
        iDay = 31 And Num
        iMonth = (15 And (Num >> 5))
        iYear = (127 And (Num >> 9))

        iYear += 2000

        FromIntToDate = New Date(iYear, iMonth, iDay)


    End Function

    ''' <summary>
    ''' Uses the same bit layout as FromIntToDate, but the year field counts from 1980, so
    ''' subtracting 20 and adding 2000 amounts to adding 1980. For example, 21231 decodes to field
    ''' 41, giving 2021, month 7, day 15.
    ''' </summary>
    Public Shared Function FromIntToDate_DosFormat(ByRef Num As UInt16) As Date
        Dim iDay As Short
        Dim iMonth As Short
        Dim iYear As Short

        iDay = 31 And Num
        iMonth = (15 And (Num >> 5))
        iYear = (127 And (Num >> 9))

        iYear -= 20
        iYear += 2000

        ' Invalid fields are logged rather than thrown. OrElse rejects a bad month before
        ' Date.DaysInMonth is reached, so that call only ever sees months 1 to 12.
        If iMonth > 12 OrElse iMonth = 0 OrElse iDay = 0 OrElse iDay > Date.DaysInMonth(iYear, iMonth) Then
            WriteErrorToFile("Utilities", "FromIntToDate_DosFormat", 0, 0, String.Format("Error in converting int date to dos format. The int date value is: {0}. Day: {1}, Month: {2}, Year: {3}.", Num, iDay, iMonth, iYear), 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            iDay = 1
            iMonth = 1
            iYear = 1900
            ' The fallback is 1 January 1900 passed through ToUniversalTime, so its clock part
            ' depends on the machine's time zone; callers can recognise a failure by the year
            ' 1900.
            Return New Date(iYear, iMonth, iDay).ToUniversalTime
        End If

        Dim d As New Date(iYear, iMonth, iDay)

        ' Round-trips through the current culture's short date string, which parses back to the
        ' same midnight date.
        Return (CDate(d.ToShortDateString))


    End Function

    ''' <summary>
    ''' Decodes the same layout by arithmetic: dividing by 512 and truncating gives the year field,
    ''' the remainder divided by 32 gives the month, and mod 32 gives the day. The year field is
    ''' used as is, with no century added, and the parts are joined as "day/month/year" for CDate,
    ''' so the result depends on how the current culture reads that order. For example, 10991 gives
    ''' "15/7/21".
    ''' </summary>
    Public Shared Function Convert_UShort_To_Date(ByRef Sign_Data As UInt16) As DateTime
        Dim iYear As Object = Math.Truncate(Sign_Data / 512)
        Dim iMonth As Object = Fix((Sign_Data - (512 * iYear)) / 32)
        Dim iDays As Byte = (Sign_Data Mod 32)
        Convert_UShort_To_Date = CDate((CStr(iDays) & "/") & iMonth & "/" & iYear)
    End Function


    ''' <summary>
    ''' Inverse of FromIntToDate, computed as (year-2000)*512 + month*32 + day, so 15 July 2021
    ''' packs to 10991.
    ''' </summary>
    Public Shared Function Convert_Date_To_Unsign(ByRef Sign_Data As Date) As Short
        Dim yyyy As Integer
        Dim mm As Integer
        Dim dd As Integer

        yyyy = (Sign_Data.Year - 2000) * 512
        mm = Sign_Data.Month
        mm *= 32
        dd = Sign_Data.Day

        Return yyyy + mm + dd
    End Function
    ''' <summary>
    ''' Inverse of FromIntToDate_DosFormat: the year is stored as years since 1980 ((year-2000)+20),
    ''' so 15 July 2021 packs to 41&lt;&lt;9 + 7&lt;&lt;5 + 15 = 21231.
    ''' </summary>
    Public Shared Function Convert_Date_To_DOS(ByRef Sign_Data As Date) As Short
        Dim yyyy As Integer = (((Sign_Data.Year - 2000) + 20) << 9)
        Dim mm As Integer = Sign_Data.Month << 5
        Dim dd As Integer = Sign_Data.Day

        Return yyyy + mm + dd
    End Function


    'This function convert unsign byte to sign short
    Public Shared Function UnSign_to_Sign_Byte(ByRef Sign As Byte) As Short
        Dim temp As Short

        ' Reads the byte as two's complement: values 128-255 map to -128..-1 by subtracting 256
        ' (200 becomes -56), and lower values pass through. A zero byte takes the empty branch and
        ' returns the Function's default of 0.
        If Sign = 0 Then
            'Do nothing
        Else
            Dim res_temp As Integer = 256

            If Sign >= 128 Then
                temp = Sign - res_temp
                Return temp
            Else
                temp = Sign
                Return temp
            End If
        End If

    End Function
    'This function convert sign Short to unsign Integer
    Public Shared Function Sign_to_Unsign_Byte(ByRef Sign As Short) As Integer
        Dim temp As Short
        Dim dif As Integer = 256

        ' Reverses UnSign_to_Sign_Byte: a negative value becomes 256 minus its magnitude, so -56
        ' becomes 200 and -1 becomes 255, and non-negative values are returned unchanged.
        If Sign < 0 Then
            temp = Math.Abs(Sign)
            Return (dif - temp)
        Else
            Return (Sign)
        End If
    End Function
    'this function convert sign short to unsign integer
    Public Shared Function Sign_to_Unsign_Int(ByRef Sign As Short) As Integer
        Dim temp As Integer
        Dim dif As Integer = 65536

        ' Same idea for 16 bits, so -1 becomes 65535. Widening with CInt before Math.Abs lets
        ' -32768 become 32768 without leaving the Short range during Abs.
        If Sign < 0 Then
            temp = Math.Abs(CInt(Sign))
            Return (dif - temp)
        Else
            Return (Sign)
        End If
    End Function
    ''' <summary>
    ''' Reads two characters at a time as a &amp;H literal, so "0AFF" becomes {&amp;H0A, &amp;HFF}.
    ''' Odd-length input drops its last character. An empty or one-character string skips the loop
    ''' and returns the initial one-element array holding 0. Non-hex characters make the CType
    ''' conversion throw.
    ''' </summary>
    Public Shared Function HexToBytes(ByVal hex_str As String) As Byte()
        Dim bytes() As Byte = New Byte(0) {}
        Dim byte_num As Integer = 0
        For i As Integer = 0 To hex_str.Length - 2 Step 2
            ' ReDim Preserve grows the array by one element per pair; the first pass reuses the
            ' initial element.
            ReDim Preserve bytes(byte_num)
            bytes(byte_num)  = CType("&H" & hex_str.Chars(i) _
                    & hex_str.Chars(i + 1), Byte)
            byte_num += 1
        Next i
        Return bytes
    End Function

    ''' <summary>
    ''' Builds upper-case hex with each byte padded to two digits, the inverse of HexToBytes, so
    ''' {10, 255} becomes "0AFF".
    ''' </summary>
    Public Shared Function BytesToHex(ByVal bytes_array() As Byte) As String
        Dim ret As String = ""
        Dim temp As String

        For i As Integer = 0 To bytes_array.Length - 1
            temp = Hex(bytes_array(i))
            If Len(temp) = 1 Then
                temp = "0" & temp
            End If
            ret &= temp
        Next i

        Return ret
    End Function

    ''' <summary>
    ''' Treats the bytes as a zero-terminated character string: it stops at the first 0 byte, maps
    ''' each byte through Chr, and trims surrounding spaces.
    ''' </summary>
    Public Shared Function CharsArrayToString(ByVal arr() As Byte) As String
        Dim ret As String = ""
        For i As Integer = 0 To arr.Length - 1
            If arr(i) = 0 Then
                Exit For
            Else
                ret &= Chr(arr(i))
            End If
        Next

        Return ret.Trim

    End Function

    ''' <summary>
    ''' Moves each file matching the wildcard pattern fileType from srcDirectory into destDirectory,
    ''' searching subfolders when searchType asks for it and overwriting files with the same name.
    ''' destDirectory is joined to the file name by plain concatenation, so it must end with a path
    ''' separator, and files from subfolders land flat in one folder.
    ''' </summary>
    Public Shared Sub MoveFiles(ByVal srcDirectory As String, ByVal destDirectory As String, ByVal fileType As String, ByVal searchType As FileIO.SearchOption)

        Try
            For Each strFile As String In My.Computer.FileSystem.GetFiles(srcDirectory, searchType, fileType)

                Dim fi As New System.IO.FileInfo(strFile)
                ' A failure on one file is logged and the loop moves on; the outer Try catches
                ' failures of the enumeration itself.
                Try
                    My.Computer.FileSystem.MoveFile(strFile, destDirectory & fi.Name, True)
                Catch ex As Exception

                    WriteErrorToFile("Functions", "MoveFiles", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
                End Try

            Next
        Catch ex As Exception

            WriteErrorToFile("Functions", "MoveFiles", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the MoveFiles pattern but without overwrite and without a per-file Try, so the first
    ''' file that fails, such as one whose target already exists, stops the copying of the remaining
    ''' files.
    ''' </summary>
    Public Shared Sub CopyFiles(ByVal srcDirectory As String, ByVal destDirectory As String, ByVal fileType As String, ByVal searchType As FileIO.SearchOption)

        Try
            For Each strFile As String In My.Computer.FileSystem.GetFiles(srcDirectory, searchType, fileType)

                Dim fi As New System.IO.FileInfo(strFile)
                My.Computer.FileSystem.CopyFile(strFile, destDirectory & fi.Name)
            Next
        Catch ex As Exception

            WriteErrorToFile("Functions", "CopyFiles", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes each matching file; a single failure is logged and stops the remaining deletions.
    ''' </summary>
    Public Shared Sub DeleteFiles(ByVal srcDirectory As String, ByVal fileType As String, ByVal searchType As FileIO.SearchOption)

        Try
            For Each strFile As String In My.Computer.FileSystem.GetFiles(srcDirectory, searchType, fileType)

                Dim fi As New System.IO.FileInfo(strFile)
                My.Computer.FileSystem.DeleteFile(strFile)
            Next
        Catch ex As Exception

            WriteErrorToFile("Functions", "DeleteFiles", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try
    End Sub
    Public Shared Sub CreateDirectory(ByVal DirectoryName As String)

        Try

            ' Strips one trailing backslash before the existence check and the create;
            ' CreateDirectory also creates any missing parent folders.
            If DirectoryName.LastIndexOf("\"c) = DirectoryName.Length - 1 Then
                DirectoryName = DirectoryName.Substring(0, DirectoryName.Length - 1)
            End If
            If Not My.Computer.FileSystem.DirectoryExists(DirectoryName) Then
                My.Computer.FileSystem.CreateDirectory(DirectoryName)
            End If
        Catch ex As Exception

            WriteErrorToFile("Functions", "CreateDirectory", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Climbs NumberOfLevelsUp parents from StartupFolder and stops early at the root, so
    ''' "C:\a\b\c" with 2 gives C:\a and a large count gives C:\. A count of zero or less returns
    ''' the start folder.
    ''' </summary>
    Private Function GetUpFolder(ByVal StartupFolder As String, ByVal NumberOfLevelsUp As Integer) As System.IO.DirectoryInfo
        Dim objUpFolder As New System.IO.DirectoryInfo(StartupFolder)
        Dim LevelCount As Boolean = True
        For intIndex As Integer = 0 To NumberOfLevelsUp - 1
            If objUpFolder.Parent Is Nothing Then
                Exit For
            Else
                objUpFolder = objUpFolder.Parent
            End If
        Next

        Return objUpFolder

    End Function


    ''' <summary>
    ''' Writes a fresh memoryTables document, replacing any file at file_path. The loop bound is
    ''' inclusive, so num_of_tables = 3 produces four table elements numbered 0 to 3, each with
    ''' Vers, Length and Data children holding "0". Exceptions are not caught here.
    ''' </summary>
    Public Shared Sub CreatXmlTablesFile(ByVal file_path As String, ByVal num_of_tables As Integer)
        Dim doc As New XmlDocument
        Dim vroot(2) As XmlElement ' Version, length, data
        Dim vtext(2) As XmlText ' version number, length and data number

        Dim element As XmlElement

        doc.LoadXml("<?xml version='1.0' ?>" & _
                                  "<memoryTables>" & _
                                  "</memoryTables>")


        Dim i As Integer
        'create tables 0-num_of_tables
        For i = 0 To num_of_tables

            ' The table element is appended to the root before its children are added. LastChild
            ' is always the child just appended, so each text node lands inside its own element.
            element = doc.CreateElement("table")
            element.SetAttribute("tableNum", i.ToString)
            doc.DocumentElement.AppendChild(element)


            vroot(0) = doc.CreateElement("Vers")
            vroot(1) = doc.CreateElement("Length")
            vroot(2) = doc.CreateElement("Data")


            vtext(0) = doc.CreateTextNode("0")
            vtext(1) = doc.CreateTextNode("0")
            vtext(2) = doc.CreateTextNode("0")


            element.AppendChild(vroot(0))
            element.LastChild.AppendChild(vtext(0))

            element.AppendChild(vroot(1))
            element.LastChild.AppendChild(vtext(1))

            element.AppendChild(vroot(2))
            element.LastChild.AppendChild(vtext(2))

        Next

        doc.Save(file_path)

    End Sub

    ''' <summary>
    ''' Creates a settings file whose empty Site_Settings root carries the farm name and the save
    ''' date as MM_dd_yy. Escape turns quotes and other markup characters into entities, so the name
    ''' cannot break the single-quoted attribute. Returns False after logging any failure.
    ''' </summary>
    Public Shared Function CreateControllerSettingXMLFile(ByVal file_path As String, ByVal farm_name As String) As Boolean

        Try
            Dim doc As New XmlDocument

            doc.LoadXml("<?xml version='1.0' ?>" & _
                        "<Site_Settings Farm_Name=" & "'" & System.Security.SecurityElement.Escape(farm_name) & "'" & " SaveDate=" & "'" & Format$(Now, "MM_dd_yy") & "'" & ">" & _
                                    "</Site_Settings>")


            doc.Save(file_path)

            Return True

        Catch ex As Exception

            WriteErrorToFile("Functions", "CreateControllerSettingXMLFile", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' house_setting_data carries either the result or an error text. On failure it holds "File Not
    ''' Found" or the exception text; otherwise it holds the first Controller element whose House
    ''' attribute equals House_number. If no element matches, the method still returns True with
    ''' Nothing, so callers must check the node.
    ''' </summary>
    Public Shared Function LoadHouseSettingFromFile(ByVal setting_file As String, ByVal House_number As Integer, ByRef house_setting_data As Object) As Boolean
        Try

            Dim doc As New XmlDocument
            Dim src_str As String

            If (My.Computer.FileSystem.FileExists(setting_file) = False) Then


                house_setting_data = "File Not Found"

                WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, house_setting_data & vbTab & setting_file, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
                Return False
            End If

            doc.Load(setting_file)

            ' The // in the XPath matches Controller elements at any depth. House_number is an
            ' Integer, so the quoted value cannot contain a quote.
            src_str = "//Controller[@House='" & House_number & "']"

            house_setting_data = doc.SelectSingleNode(src_str)

            Return True


        Catch ex As Exception
            house_setting_data = ex.ToString
            WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            Return False

        End Try


    End Function
    ''' <summary>
    ''' Extended form that also checks the settings suit the selected controller. error_type reports
    ''' why it failed: File_Not_Found, General_Error on exceptions, or a mismatch code from
    ''' CheckSettingSelectedControllerInfo, which also fills src and target with the file's and the
    ''' controller's values.
    ''' </summary>
    Public Shared Function LoadHouseSettingFromFile(ByVal setting_file As String, ByVal House_number As Integer, ByRef house_setting_data As Object, ByVal controller_info As Object,
                                                    Optional ByRef error_type As DOWNLOAD_UPLOAD_SETTING_MESSAGES = DOWNLOAD_UPLOAD_SETTING_MESSAGES.None, Optional ByRef src As String = "", Optional ByRef target As String = "") As Boolean
        Try

            Dim doc As New XmlDocument
            Dim src_str As String
            Dim setting_controller_info As XmlNodeList

            If (My.Computer.FileSystem.FileExists(setting_file) = False) Then

                error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.File_Not_Found
                WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, error_type.ToString & vbTab & setting_file, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
                Return False
            End If

            doc.Load(setting_file)

            src_str = "//Controller[@House='" & House_number & "']"

            house_setting_data = doc.SelectSingleNode(src_str)

            If house_setting_data IsNot Nothing Then
                ' "@*" returns all attributes of the Controller element in document order, which
                ' CheckSettingSelectedControllerInfo reads by position.
                src_str = "@*"
                setting_controller_info = CType(house_setting_data, XmlElement).SelectNodes(src_str)
                'Check if selected controller firmware info is match to setting controller firmware info.
                error_type = CheckSettingSelectedControllerInfo(controller_info, setting_controller_info, src, target)

                If error_type <> DOWNLOAD_UPLOAD_SETTING_MESSAGES.None Then
                    Return False
                Else
                    Return True
                End If
            Else
                ' When no Controller matches, the method returns False without assigning
                ' error_type, so error_type keeps whatever value the caller passed in.
                Return False
            End If
        Catch ex As Exception
            error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.General_Error
            WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            Return False

        End Try
    End Function
    ''' <summary>
    ''' target_controller_info is late-bound, so its ControllerType and version members are resolved
    ''' at run time, and a missing member ends up as General_Error. Returns None only when the type,
    ''' major and minor all match.
    ''' </summary>
    Private Shared Function CheckSettingSelectedControllerInfo(ByVal target_controller_info As Object, ByVal setting_controller_info As XmlNodeList, Optional ByRef src As String = "", Optional ByRef target As String = "") As DOWNLOAD_UPLOAD_SETTING_MESSAGES

        Try
            ' Relies on attribute order: position 1 is the controller type (its name, as
            ' AddControllerToSettingFile writes it), 3 is the major version and 4 the minor. Type is checked first, so a type mismatch never reports versions. A
            ' missing attribute ends in the Catch and yields General_Error.
            If setting_controller_info(1).InnerText = target_controller_info.ControllerType.ToString Then
                ' The version texts are compared with the controller's values under VB's loose
                ' conversion rules; attributes at positions 0 and 2 are not compared.
                If (setting_controller_info(3).InnerText = target_controller_info.ControllerVersionMajor) And
                        (setting_controller_info(4).InnerText = target_controller_info.ControllerVersionMinor) Then

                    Return DOWNLOAD_UPLOAD_SETTING_MESSAGES.None

                Else
                    ' On a version mismatch, src and target receive "major.minor" strings, for
                    ' example "3.12" from the file and "3.14" from the controller.
                    src = setting_controller_info(3).InnerText & "." & setting_controller_info(4).InnerText
                    target = target_controller_info.ControllerVersionMajor & "." & target_controller_info.ControllerVersionMinor

                    Return DOWNLOAD_UPLOAD_SETTING_MESSAGES.Controller_Ver_Mismatch

                End If
            Else
                ' On a type mismatch, src and target receive the two type names instead.
                src = setting_controller_info(1).InnerText
                target = target_controller_info.ControllerType

                Return DOWNLOAD_UPLOAD_SETTING_MESSAGES.Controller_Type_Mismatch

            End If
        Catch ex As Exception

            WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            Return DOWNLOAD_UPLOAD_SETTING_MESSAGES.General_Error
        End Try

    End Function


End Class
