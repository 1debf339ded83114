Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports DalnoMex

Public Class MainScreenDefaultValueForTouch

    Public Sub Load()
        Try
            Dim ser As XmlSerializer = New XmlSerializer(Me.GetType)
            ' The file name is appended directly, so SettingFolder must end with a path
            ' separator.
            Dim sr As New StreamReader(SettingFolder & "MainScreenDefaultValueForTouch.xml")
            Dim loaded As Object = ser.Deserialize(sr)
            sr.Close()
            Utilities.DisposeObject(sr)
            For Each fi As System.Reflection.FieldInfo In Me.GetType.GetFields(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)
                If Not fi.IsInitOnly AndAlso Not fi.IsLiteral Then fi.SetValue(Me, fi.GetValue(loaded))
            Next
            For Each pi As System.Reflection.PropertyInfo In Me.GetType.GetProperties(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)
                If pi.CanRead AndAlso pi.CanWrite AndAlso pi.GetIndexParameters().Length = 0 Then pi.SetValue(Me, pi.GetValue(loaded, Nothing), Nothing)
            Next
        Catch ex As Exception
            ' Errors are only logged and never rethrown, so the caller cannot tell whether
            ' this succeeded.
            Utilities.WriteErrorToFile("MainScreenDefaultValueForTouch", "Load", 0, 0, "In Loading " & SettingFolder & " MainScreenDefaultValueForTouch.xml in " & ex.ToString)
        End Try
    End Sub

    Public Sub Save()
        Try
            Dim ser As XmlSerializer = New XmlSerializer(Me.GetType)
            ' StreamWriter overwrites any existing file. If Serialize throws, the writer is
            ' not closed in this path.
            Dim sw As New StreamWriter(SettingFolder & "MainScreenDefaultValueForTouch.xml")
            ser.Serialize(sw, Me)
            sw.Close()
            Utilities.DisposeObject(sw)
        Catch ex As Exception
            Utilities.WriteErrorToFile("MainScreenDefaultValueForTouch", "Save", 0, 0, "In Saving " & SettingFolder & " MainScreenDefaultValueForTouch.xml in " & ex.ToString)
        End Try
    End Sub
End Class
