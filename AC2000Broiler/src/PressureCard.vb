' Reads a single byte from offset 1 of the command-73 reply and exposes it unchanged as
' PressureCardExist.
Imports DalnoMex
Imports SolnoLio
Imports System

Public Class PressureCard
    Inherits cEmptyTable
    Private Pressure As Byte
    Public Sub New()
        MyBase.new()
        m_intTableCommandID = 73
    End Sub
    Public ReadOnly Property PressureCardExist As Byte
        Get
            Return Pressure
        End Get
    End Property
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Utilities.ElementConverter(conv_buf, Pressure, data_direction, 1)
    End Sub
End Class
