''' <summary>
''' Base for tables that also act as IPlatinumTableFactory, where each subclass supplies CreateTable
''' to build a SolnoLio.cTable from a preferences set.
''' </summary>
Public MustInherit Class cPlatinumTableFactoryWrapper
    Inherits cPlatinumProTable
    Implements IPlatinumTableFactory

    Public MustOverride Function CreateTable(ByVal TablePreferncesSet As Object) As SolnoLio.cTable _
                                                                        Implements IPlatinumTableFactory.CreateTable
End Class
