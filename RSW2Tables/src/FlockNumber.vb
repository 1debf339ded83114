Imports DalnoMex.Utilities
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' This table also apeears in ManagmentGrowthDay table, the user can change each one of this.
''' This table is calcuated and not reted to any preferences relation (App.Config)
''' </summary>
''' <remarks></remarks>
Public Class FlockNumber
    Inherits cEmptyTable

    ''' <summary>
    ''' One instance is shared with ManagmentGrowthDay, so both tables read and write this same
    ''' value.
    ''' </summary>
    Private m_intFlockNumber As Integer


    Public Sub New()
        Me.m_intTableCommandID = 58  'Fix number
    End Sub

    Property FlockNumber As Integer
        Get
            Return Me.m_intFlockNumber
        End Get
        Set(value As Integer)
            Me.m_intFlockNumber = value
        End Set
    End Property


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If MyBase.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' A conversion error is logged and swallowed. The field keeps its previous value and
        ' the caller is not told.
        Try
            ElementConverter(conv_buf, Me.m_intFlockNumber, data_direction, 1, MyBase.IsBigEndian)
        Catch ex As Exception
            WriteErrorToFile("FlockNumber", "CopyDataVer1", CType(MODULES_NAMES.UNKNOWN, MODULES_NAMES), 0, ex.Message)
        End Try
    End Sub

End Class
