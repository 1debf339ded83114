''' <summary>
''' Names of the devices groups as the devices groups lists key them (see "Silo" in the
''' PlatinumPro dashboard and feed inventory tables).
''' </summary>
Public NotInheritable Class DevicesGroupsNames
    Public Const Silo As String = "Silo"
End Class
