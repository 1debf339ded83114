''' <summary>
''' Keeps a curtain settings record in m_structCurtain and exposes its three fields as properties.
''' CopyData moves those fields between the structure and conv_buf, in the direction it is given.
''' The constructor sets table command ID 162 and turns off the column header.
''' </summary>
Public Class Sys_STD_Curtain
    Inherits cPlatinumProTable

    Public m_structCurtain As Sys_STD_Curtain_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 162
        _ShowColumnsHeader = False
    End Sub

#Region "Table Data Copy"

    ''' <summary>
    ''' Each property reads and writes the structure field directly, so a value set here is what
    ''' CopyData sends to conv_buf next, and values CopyData loads show up here.
    ''' </summary>
    Public Property StepsDelay() As Short
        Get
            Return m_structCurtain.StepsDelay
        End Get
        Set(ByVal value As Short)
            m_structCurtain.StepsDelay = value
        End Set
    End Property

    Public Property MinPosition() As Byte
        Get
            Return m_structCurtain.MinPosition
        End Get
        Set(ByVal value As Byte)
            m_structCurtain.MinPosition = value
        End Set
    End Property

    Public Property StepSizePercent() As Byte
        Get
            Return m_structCurtain.StepSizePercent
        End Get
        Set(ByVal value As Byte)
            m_structCurtain.StepSizePercent = value
        End Set
    End Property

    ''' <summary>
    ''' Copy structure data to data buffer or vice versa, depends on data direction.
    ''' </summary>
    ''' <param name="data_direction">Copy direction</param>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The same three calls run in one fixed order whichever way data goes, so the field order
        ' and types (Short, Byte, Byte) match in both directions.
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structCurtain.StepsDelay, data_direction)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structCurtain.MinPosition, data_direction)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structCurtain.StepSizePercent, data_direction)
    End Sub

#End Region

End Class
