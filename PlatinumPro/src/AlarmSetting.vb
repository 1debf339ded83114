''' <summary>
''' Builds the alarm settings table by letting its base class initialize it, then handing the same
''' preferences and related objects to an AlarmSettingNew instance that becomes the active object.
''' </summary>
Public Class AlarmSetting
    Inherits cPlatinumTableCreator
    Public Sub New()
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objActiveObject = New AlarmSettingNew()
        'General
        m_objActiveObject.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
End Class
