' Reads and writes MainScreenDefaultValueForTouch.xml in SettingFolder, using an XmlSerializer
' built for the runtime type. Load only checks that the file deserializes, while Save writes the
' current instance. Both log any failure through Utilities.WriteErrorToFile and never rethrow.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports DalnoMex

Public Class MainScreenDefaultValueForTouch

    Public Sub Load()
        Try
            Dim ser As XmlSerializer = New XmlSerializer(Me.GetType)
            Dim sr As New StreamReader(SettingFolder & "MainScreenDefaultValueForTouch.xml")
            ' The class holds no settings of its own, so the file is read and nothing is copied.
            ser.Deserialize(sr)
            sr.Close()
            Utilities.DisposeObject(sr)
        Catch ex As Exception
            Utilities.WriteErrorToFile("MainScreenDefaultValueForTouch", "Load", 0, 0, "In Loading " & SettingFolder & " MainScreenDefaultValueForTouch.xml in " & ex.ToString)
        End Try
    End Sub

    Public Sub Save()
        Try
            Dim ser As XmlSerializer = New XmlSerializer(Me.GetType)
            ' The file name is joined to SettingFolder with no separator, so SettingFolder must
            ' already end with one. An existing file is overwritten.
            Dim sw As New StreamWriter(SettingFolder & "MainScreenDefaultValueForTouch.xml")
            ser.Serialize(sw, Me)
            sw.Close()
            Utilities.DisposeObject(sw)
        Catch ex As Exception
            Utilities.WriteErrorToFile("MainScreenDefaultValueForTouch", "Save", 0, 0, "In Saving " & SettingFolder & " MainScreenDefaultValueForTouch.xml in " & ex.ToString)
        End Try
    End Sub
End Class
