''' <summary>
''' Base of the AC2000 (broiler and breeder) tables. Its properties carry the names of the
''' AC2000TablesPreferencesInitiatorObj fields, so InitializeTable (SetPreferencesValues) fills
''' them from the controller's preferences.
''' </summary>
Public Class cAC2000Table
    Inherits cEmptyTable

    Public Property ControllerType As Short
    Public Property ControllerVersionMajor As Integer
    Public Property ControllerVersionMinor As Integer
    Public Property ControllerVersionRevision As Integer
    Public Property SensorTemperatureLimit As Integer
    Public Property MinMaxMode As Integer
    Public Property ACType As AC2000Type
    Public Property VentLevel As Integer

    ''' <summary>
    ''' The running conv_buf index that CopyData converts at.
    ''' </summary>
    Protected offset As Integer

    ''' <summary>
    ''' Sizing the table also makes its buffer (upper bound the size, as cTable.ReadData makes it),
    ''' so a table written without being read first has one.
    ''' </summary>
    Public Overrides Property TableSize As Integer
        Get
            Return m_intTotalTableDataSize
        End Get
        Set(ByVal value As Integer)
            m_intTotalTableDataSize = value
            ReDim conv_buf(m_intTotalTableDataSize)
        End Set
    End Property

End Class
