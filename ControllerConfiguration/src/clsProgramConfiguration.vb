' Holds a controller's program configuration, created for the controller's memory version and
' stored in a file named "Program_" plus signature plus suffix. Loaded data is parsed only when
' the signature is unchanged. UpdateConfiguration replaces the data, rebuilds the file name from
' the current signature and saves.
Imports DalnoMex

Friend Class clsProgramConfiguration
    Inherits clsConfiguration
    Public Sub New(ConfigFolder As String, FarmName As String, HouseInfo As ControllerInfo, Signature As String)
        MyBase.New(ConfigFolder, FarmName, HouseInfo, Signature)
        Me.m_strConfigFileNamePrefix = "Program_"
        Me.m_strConfigFileName = Me.m_strConfigFileNamePrefix & Signature & Me.CONFIG_FILE_NAME_SUFFIX
        Me.m_objConfig = New cProgramConfigData(HouseInfo.ControllerMemoryVersion)
        Me.Load()
        If Me.SignatureChanged = False Then
            Me.ParseConfigData()
        End If

    End Sub
    ''' <summary>
    ''' Empty: nothing is derived from the program data.
    ''' </summary>
    Friend Overrides Sub ParseConfigData()

    End Sub

    Public Overrides Sub UpdateConfiguration(NewConfiguration As Object)
        Me.m_objConfig = NewConfiguration
        Me.ParseConfigData()
        ' Uses the current Signature so the save targets the present file name.
        Me.m_strConfigFileName = Me.m_strConfigFileNamePrefix & Me.Signature & Me.CONFIG_FILE_NAME_SUFFIX
        Me.Save()
    End Sub

End Class
