' Extends the time table with a link to a GrowthDay object and exposes its growth day. Reading
' fills the shared buffer, copies it into the base structure, then reads related tables. The grid
' conversion and struct update overrides have empty bodies, so nothing is moved between the grid
' and the structure here.
Imports DalnoMex
Imports SolnoLio

Public Class TimeAndGrowthDay
    Inherits Time

    Sub New()
        MyBase.New()
        m_intTableCommandID = 93
        MyBase.enable_send_to = True
    End Sub

    Private m_objGrowthDay As GrowthDay
    ReadOnly Property GetGrowthDay As Integer
        Get
            ' Needs InitializeTable to have run first, since that is what sets m_objGrowthDay.
            Return m_objGrowthDay.GrowthDay
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objGrowthDay = MyBase.CreateObjectReference("GrowthDay", True, True)
        m_intTotalTableDataSize = 4
    End Sub

    Public Overrides Function ReadData(Primary As Byte, offset As UShort) As Boolean
        Dim bRetVal As Boolean = True
        If (MyBase.ReadData(Primary, offset)) Then
            ' The copy only happens after a successful base read.
            MyBase.CopyData(DataDirection.Retrieve)

            ' Related tables are read only when RelatedObjects is set. A failure there still
            ' returns False, even though the data has already been copied.
            If (Not RelatedObjects Is Nothing) Then
                If (Not ReadRelatedTables()) Then
                    bRetVal = False
                End If
            End If

        Else
            bRetVal = False
        End If
        Return bRetVal
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

End Class
