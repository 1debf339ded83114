' Reads the input side's device group definitions. It reuses the output group table's parsing with
' command 35 and the input device type selected, and it sets table version 1 after the base
' initialization.
Imports DalnoMex

Public Class ControllerInputDevicesGroupsDefinition
    Inherits ControllerOutputDevicesGroupsDefinition

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 35
        m_intInputOrOutput = 0

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_enumTableVersion = TableVersion.Version_1
    End Sub

End Class
