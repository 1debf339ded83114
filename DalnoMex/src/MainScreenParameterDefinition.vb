''' <summary>
''' Describes one main screen parameter by name, key and display and relevance flags. Because this
''' is a structure, Copy and the Update methods change only the instance they run on, and a change
''' made on a copy taken from a collection or property is lost.
''' </summary>
Public Structure MainScreenParameterDefinition
    Public ParameterName As String
    Public ParameterKey As String
    Public ParameterIsDisplay As Boolean
    Public IsRelevant As Boolean


    Sub Copy(Src As MainScreenParameterDefinition)
        ParameterName = Src.ParameterName
        ParameterKey = Src.ParameterKey
        ParameterIsDisplay = Src.ParameterIsDisplay
        IsRelevant = Src.IsRelevant

    End Sub

    Sub UpdateDisplayStatus(value As Boolean)
        ParameterIsDisplay = value
    End Sub

    Sub UpdateRelevantStatus(value As Boolean)
        IsRelevant = value
    End Sub

End Structure
