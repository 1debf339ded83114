' Edits male and female daily mortality and sends each value to the controller through its own
' update object. InitializeTable must run first, because it finds the two update objects among the
' related objects by runtime type name. In the grid, entry rows 0 and 2 show 0, and rows 1 and 3
' hold the female and male values. UpdateStruct copies rows 1 and 3 back, and TransmitData packs
' and sends male, then female.
Imports DalnoMex
Imports SolnoLio

Public Class NewMortalityManagement
    Inherits cAC2000Table

    ' This is data block that read from AC2000
    Protected m_intMortality As Int16
    Protected m_intCulled As Int16

    Private m_objMaleMortalityUpdate As MaleMortalityUpdate
    Private m_objFemaleMortalityUpdate As FemaleMortalityUpdate

    Public Sub New()
        m_intTableCommandID = 66
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' If a type appears twice, the last one wins. If either is absent, its field stays Nothing
        ' and the CanRead lines below throw.
        For indx = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(indx).GetType.Name
                Case "MaleMortalityUpdate"
                    m_objMaleMortalityUpdate = _RelatedObjects(indx)
                Case "FemaleMortalityUpdate"
                    m_objFemaleMortalityUpdate = _RelatedObjects(indx)
            End Select
        Next
        m_objMaleMortalityUpdate.CanRead = True
        m_objFemaleMortalityUpdate.CanRead = True
    End Sub

    Public Overrides Function ReadData(Primary As Byte, offset As UShort) As Boolean
        ' Reads nothing and reports success.
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLang As DalnoMex.Lang)
        dg_table(0, 1) = 0
        dg_table(1, 1) = m_objFemaleMortalityUpdate.DataToUpdate
        dg_table(2, 1) = 0
        dg_table(3, 1) = m_objMaleMortalityUpdate.DataToUpdate
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_objFemaleMortalityUpdate.DataToUpdate = dg_table(1, 1)
        m_objMaleMortalityUpdate.DataToUpdate = dg_table(3, 1)
    End Sub

    Public Overrides Function TransmitData(Primery As Byte, offset As UShort) As Boolean
        Dim result As Boolean = False
        m_objMaleMortalityUpdate.CopyData(DataDirection.WriteToBuffer)
        m_objFemaleMortalityUpdate.CopyData(DataDirection.WriteToBuffer)
        ' Both sends use the controller ID and offset 0, not the arguments. And runs the female
        ' send even if the male send fails, and True needs both.
        result = m_objMaleMortalityUpdate.TransmitData(CByte(m_intControllerID), 0)
        result = result And m_objFemaleMortalityUpdate.TransmitData(CByte(m_intControllerID), 0)
        Return result
    End Function


End Class
