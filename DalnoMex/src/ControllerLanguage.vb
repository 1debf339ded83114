''' <summary>
''' Holds a key, the chosen display language and a string list; only the constructor creates the
''' list, so a default instance leaves it Nothing.
''' </summary>
Public Structure ControllerLanguage

    Public key As String
    Public SelectedLanguage As Lang
    Public KeyLanguagesStr As List(Of String)

    Public Sub New(DisplayedLanguage As Lang)
        SelectedLanguage = DisplayedLanguage
        KeyLanguagesStr = New List(Of String)
    End Sub
End Structure
