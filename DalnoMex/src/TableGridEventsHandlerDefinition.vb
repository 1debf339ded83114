''' <summary>
''' Describes a grid event with its handler and an optional upper-level action with columns, rows
''' and data. The byte argument is unused; that constructor creates the three lists, which a default
''' instance leaves Nothing.
''' </summary>
Public Structure TableGridEventsHandlerDefinition
    Public GridEvent As DataGridViewEvents
    Public EventHandler As Action(Of Object)
    Public PerformActionInUpperLevel As Boolean
    Public ActionToPerform As ActionToPerformInUpperLevel
    Public ActionColumns As List(Of Integer)
    Public ActionRows As List(Of Integer)
    Public ActionData As List(Of Object)
    Public Sub New(dummy As Byte)
        ActionColumns = New List(Of Integer)
        ActionRows = New List(Of Integer)
        ActionData = New List(Of Object)
    End Sub


End Structure
