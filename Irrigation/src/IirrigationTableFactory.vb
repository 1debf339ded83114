' Declares two interfaces with the same single member, which builds a cTable from a preferences
' object passed as Object.
Imports SolnoLio

Public Interface IirigationTableFactory
    Function CreateTable(ByVal TablePreferncesSet As Object) As cTable
End Interface

Public Interface IirrigationTableFactory
    Function CreateTable(ByVal TablePreferncesSet As Object) As cTable
End Interface
