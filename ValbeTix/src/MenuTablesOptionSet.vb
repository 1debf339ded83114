' Groups a menu's name, ID and table definitions, with dependency checking off by default.
Imports System.Xml.Serialization

Class MenuTablesOptionSet
    Public MenuName As String
    Public MenuID As Integer
    Public MenuOptions As New List(Of MenuTablesDefinition)
    Public CheckDependencies As Boolean = False
End Class
