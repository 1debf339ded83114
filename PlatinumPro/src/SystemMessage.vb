' Shows a log of system messages read from SystemMessage.xml in the database folder, rather than
' from the controller. The constructor loads the document and takes the row count from its Message
' elements. InitializeTable reloads the file into a list of structures, one per /Messages/Message
' node, and ConvertDataFromStructureToDataTable writes that list into a seven-column grid with a
' 1-based row number first. ReadData transfers nothing and returns True.
Imports DalnoMex.modConsts
Imports System.Xml
Public Class SystemMessage
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Serves as a scratch record, rebuilt for each node in CopyDataFromXmlFileToStructure before
    ''' it is added to the list.
    ''' </summary>
    Protected m_structSystemMessage As SystemMessage_Struct
    Protected m_listObjSystemMessage As List(Of SystemMessage_Struct) = New List(Of SystemMessage_Struct)

    Private m_strSystemMessageFileName As String
    ''' <summary>
    ''' With no resolver, the document does not fetch external resources referenced by the file
    ''' while loading.
    ''' </summary>
    Private m_xmlDoc As XmlDocument = New XmlDocument With {.XmlResolver = Nothing}


    Public ReadOnly Property XmlDocument() As XmlDocument
        Get
            Return m_xmlDoc
        End Get
    End Property

    Public ReadOnly Property SystemMessageFileName() As String
        Get
            Return m_strSystemMessageFileName
        End Get
    End Property

    Public Sub New()
        m_intTableCommandID = 253
        _ShowColumnsHeader = False
        m_strTableName = "TableName_SystemMessage"
        ' Collapses each doubled backslash in the folder path to one before the file name is
        ' appended.
        m_strSystemMessageFileName = DalnoMex.modConsts.DBFolder.Replace("\\", "\") & "SystemMessage.xml"
        Try
            ' A load failure is logged rather than raised, which leaves the document empty and the
            ' row count at 0.
            m_xmlDoc.Load(m_strSystemMessageFileName)
        Catch ex As Exception
            Call DalnoMex.Utilities.WriteErrorToFile("SystemMessage", "ctor", m_intControllerID, 0, ex.ToString)
        End Try
        ' The row count is taken once, from the document as loaded here.
        m_intTableTotalRows = GetNumberOfMessageInSystemMessageFile()
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' This reloads the file, so the grid reflects the file's contents at initialization rather
        ' than at construction.
        Call CopyDataFromXmlFileToStructure()
    End Sub

    Protected Structure SystemMessage_Struct
        Dim EventDate As String
        Dim GrowthDay As Integer
        Dim ControllerID As Integer
        Dim TableName As Object
        Dim EventMessage As String
        Dim ErrorMessage As String
    End Structure

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 7
    End Sub

    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal offset As UInt16) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Column 0 holds intIndex + 1, a 1-based sequence number, and columns 1 to 6 hold the record
    ''' fields in list order.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Dim intIndex As Integer = 0

        For Each objSystemMessageStruct In m_listObjSystemMessage
            dg_table.AddData(intIndex + 1, intIndex, 0)
            dg_table.AddData(objSystemMessageStruct.EventDate, intIndex, 1)
            dg_table.AddData(objSystemMessageStruct.GrowthDay, intIndex, 2)
            dg_table.AddData(objSystemMessageStruct.ControllerID, intIndex, 3)
            dg_table.AddData(objSystemMessageStruct.TableName, intIndex, 4)
            dg_table.AddData(objSystemMessageStruct.EventMessage, intIndex, 5)
            dg_table.AddData(objSystemMessageStruct.ErrorMessage, intIndex, 6)
            intIndex += 1
        Next

        Call UpdateHelpArray(dg_table)
    End Sub

    Public Sub CopyDataFromXmlFileToStructure()
        m_listObjSystemMessage.Clear()

        ' Unlike the constructor, this load is not guarded, so a missing or malformed file raises
        ' to the caller after the list has already been cleared.
        m_xmlDoc.Load(m_strSystemMessageFileName)

        Dim xmlNodeList As XmlNodeList = m_xmlDoc.DocumentElement.SelectNodes("/Messages/Message")


        For Each xmlNode As XmlNode In xmlNodeList
            m_structSystemMessage = New SystemMessage_Struct
            ' If a node lacks one of the six attributes, GetNamedItem returns Nothing and reading
            ' Value throws.
            m_structSystemMessage.TableName = xmlNode.Attributes.GetNamedItem("Table_Name").Value
            m_structSystemMessage.EventDate = xmlNode.Attributes.GetNamedItem("Event_Date").Value
            m_structSystemMessage.EventMessage = xmlNode.Attributes.GetNamedItem("Event_Message").Value
            m_structSystemMessage.ErrorMessage = xmlNode.Attributes.GetNamedItem("Error_Message").Value
            ' Growth_Day and Controller_ID are stored as text in the attributes and are converted
            ' to Integer on assignment, which fails for non-numeric text.
            m_structSystemMessage.GrowthDay = xmlNode.Attributes.GetNamedItem("Growth_Day").Value
            m_structSystemMessage.ControllerID = xmlNode.Attributes.GetNamedItem("Controller_ID").Value
            m_listObjSystemMessage.Add(m_structSystemMessage)
        Next

    End Sub

    Public Function GetNumberOfMessageInSystemMessageFile() As Integer
        ' Counts every Message element anywhere in the document, while the loader reads only those
        ' directly under the Messages root, so the two counts agree only when all messages sit
        ' there.
        Dim xmlNodeList As XmlNodeList = m_xmlDoc.GetElementsByTagName("Message")
        Return xmlNodeList.Count
    End Function


End Class
