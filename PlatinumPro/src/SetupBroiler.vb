Imports DalnoMex.Utilities

Public Class SetupBroiler
    Inherits Setup

    ''' <summary>
    ''' The base conversion runs first so UpdateHelpArray works on the table it has just filled.
    ''' </summary>
    Public Overloads Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        MyBase.ConvertDataFromStructureToDataTable(dg_table, SelectedLanguage)
        UpdateHelpArray(dg_table) 'This is to change stam values to real ones
    End Sub

End Class
