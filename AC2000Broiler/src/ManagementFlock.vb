' Combines the flock number and the new-flock flag into one two-row grid for command 25 and keeps
' no data of its own. It reads and writes through ManagementFlockNumber and ManagementNewFlock,
' which InitializeTable creates, so InitializeTable must run before the grid or transmit methods.
' ReadData reads nothing and reports success.
Imports DalnoMex
Imports SolnoLio

Public Class ManagementFlock
    Inherits cAC2000Table


    Dim m_objFlockNumber As ManagementFlockNumber
    Dim m_objNewFlock As ManagementNewFlock
    Dim CheckNewFlock As Byte

    Public Sub New()
        m_intTableCommandID = 25
        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objFlockNumber = CreateObjectReference("ManagementFlockNumber", True, True)
        m_objNewFlock = CreateObjectReference("ManagementNewFlock", True, True)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        dg_table.AddData(m_objFlockNumber.Flock, 0, 1)
        dg_table.AddData(0, 1, 1)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_objFlockNumber.SetFlockNumber(dg_table(0, 1))
        m_objNewFlock.SetIsNewFlock(dg_table(1, 1))
        ' The flag is cached so that TransmitData can decide whether to send the new-flock table.
        CheckNewFlock = dg_table(1, 1)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 2
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Function ReadData(Primary As Byte, offset As UInt16) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Sends the flock number first, and the new-flock table only when the cached flag is non-zero.
    ''' Once the flock-number send succeeds, True is returned whatever the new-flock send returns.
    ''' </summary>
    Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean
        If (TransmitRelatedTable(m_objFlockNumber, Primery, offset)) Then
            If (CheckNewFlock <> 0) Then
                If (TransmitRelatedTable(m_objNewFlock, Primery, offset)) Then
                    Return True
                End If
            End If
            Return True
        End If
        Return False
    End Function
End Class
