''' <summary>
''' Wraps table creation: after base initialization it makes a FeedInventoryNew the active object
''' and initializes it with the same preferences and related objects.
''' </summary>
Public Class FeedInventory
    Inherits cPlatinumTableCreator
    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objActiveObject = New FeedInventoryNew()
        m_objActiveObject.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
End Class
