' Abstract base for per-card channel tables. Each derived class must supply the card kind, device
' I/O type, type of I/O and the device data list for its card, and the constructor gives
' m_objDtForDownGrid a new empty DataTable.
Imports DalnoMex

Public MustInherit Class cPlatinumChannalTableBaseClass
    Inherits cPlatinumProIOBaseTable

#Region " Variables "
    Protected Property ForDisplay As Boolean = False
    Protected m_objHelper As clsDeviceTablesUIHelper
    Protected m_intCardNumber As Short

#End Region

#Region " Properties "

    '*********************************************************************************************************
    ' ABSTRACT PROPERTY
    '*********************************************************************************************************

    Protected MustOverride Property CardKind() As CARD_KIND

    Protected MustOverride Property IOType() As DeviceIOType

    Protected MustOverride Property TypeOfIO() As TypeOfIO

    Protected MustOverride Property ListDeviceDataForCard() As List(Of Object)

#End Region

#Region " Init Functions "

    Public Sub New()
        m_objDtForDownGrid = New DataTable
    End Sub

#End Region

End Class
