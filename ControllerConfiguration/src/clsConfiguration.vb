''' <summary>
''' One configuration of a house (card map, IO map or program), kept as an XML file named
''' prefix + signature + CONFIG_FILE_NAME_SUFFIX in the house's folder under the config folder. A
''' signature with no file yet reads as SignatureChanged: the configuration must come from the
''' controller again.
''' </summary>
Friend MustInherit Class clsConfiguration
    Protected Friend ReadOnly CONFIG_FILE_NAME_SUFFIX As String = ".xml"
    Protected Friend m_strConfigFileNamePrefix As String
    Protected Friend m_strConfigFileName As String
    Protected Friend m_objConfig As Object
    Private m_strConfigFolder As String
    Private m_boolSignatureChanged As Boolean

    Public Sub New(ConfigFolder As String, FarmName As String, HouseInfo As ControllerInfo, Signature As String)
        If FarmName = "" Then FarmName = "Touch"
        m_strConfigFolder = Path.Combine(ConfigFolder, "Farm_" & FarmName, "House_" & HouseInfo.ControllerID)
        Me.Signature = Signature
    End Sub

    Public Property Signature As String

    Public ReadOnly Property SignatureChanged As Boolean
        Get
            Return m_boolSignatureChanged
        End Get
    End Property

    ''' <summary>
    ''' Reads the file of the current name into m_objConfig, as the type m_objConfig already has.
    ''' A missing or unreadable file marks the signature as changed and keeps m_objConfig.
    ''' </summary>
    Friend Sub Load()
        Dim strFile As String = Path.Combine(m_strConfigFolder, m_strConfigFileName)
        m_boolSignatureChanged = True
        If Not File.Exists(strFile) Then Return
        Try
            Using reader As New FileStream(strFile, FileMode.Open, FileAccess.Read)
                m_objConfig = New XmlSerializer(m_objConfig.GetType).Deserialize(reader)
            End Using
            m_boolSignatureChanged = False
        Catch ex As Exception
            Utilities.WriteErrorToFile("ControllerConfiguration", "Load", 0, 0, strFile & vbCrLf & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes m_objConfig to the file of the current name; the configuration then matches its
    ''' signature.
    ''' </summary>
    Friend Sub Save()
        Dim strFile As String = Path.Combine(m_strConfigFolder, m_strConfigFileName)
        Try
            Directory.CreateDirectory(m_strConfigFolder)
            Using writer As New FileStream(strFile, FileMode.Create, FileAccess.Write)
                Call New XmlSerializer(m_objConfig.GetType).Serialize(writer, m_objConfig)
            End Using
            m_boolSignatureChanged = False
        Catch ex As Exception
            Utilities.WriteErrorToFile("ControllerConfiguration", "Save", 0, 0, strFile & vbCrLf & ex.ToString)
        End Try
    End Sub

    Friend MustOverride Sub ParseConfigData()
    Public MustOverride Sub UpdateConfiguration(NewConfiguration As Object)
End Class
