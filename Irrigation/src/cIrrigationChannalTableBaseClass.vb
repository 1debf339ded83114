' Abstract base for input or output channel tables. Derived classes supply the card kind, I/O
' direction and per-card device list, and each instance starts with an empty down-grid data table.
Imports DalnoMex

Public MustInherit Class cIrrigationChannalTableBaseClass
    Inherits Irrigation.cIrrigationIOBaseTable
    Protected m_objHelper As clsDeviceTablesUIHelper
    Protected m_intCardNumber As Short
    Protected MustOverride Property CardKind As CARD_KIND
    Protected MustOverride Property IOType As DeviceIOType
    Protected MustOverride Property TypeOfIO As TypeOfIO
    Protected MustOverride Property ListDeviceDataForCard As List(Of Object)
    Private _ForDisplay As Boolean = False
    Protected Property ForDisplay() As Boolean
        Get
            Return _ForDisplay
        End Get
        Set(ByVal Value As Boolean)
            _ForDisplay = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        m_objDtForDownGrid = New DataTable
    End Sub 'New

End Class
