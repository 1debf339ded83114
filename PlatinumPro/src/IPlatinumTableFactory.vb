''' <summary>
''' Declares one factory method that builds a cTable from a preferences object passed as Object.
''' </summary>
Public Interface IPlatinumTableFactory
    Function CreateTable(ByVal TablePreferncesSet As Object) As SolnoLio.cTable

End Interface
