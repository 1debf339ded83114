''' <summary>
''' Holds the visibility flags and texts of the vent panel helpers. The cycle helpers use two
''' separate lists of flags and strings, which are created empty and which this class does not keep
''' in step. Dispose clears both lists and sets them to Nothing.
''' </summary>
Public Class VentPanelProperties
    Implements IDisposable

    Public ShowCycleHelpers As List(Of Boolean)
    Public ShowTunnelHelper As Boolean
    Public ShowNaturalHelper As Boolean
    Public ShowCapacityHelper As Boolean
    Public ShowInfoHelper As Boolean
    Public CycleHelperStrings As List(Of String)
    Public TunnelHelperString As String
    Public CapacityHelperString As String
    Public NaturalHelperString As String
    Public InfoHelperString As String

    Public Sub New()
        CycleHelperStrings = New List(Of String)
        ShowCycleHelpers = New List(Of Boolean)
        ShowTunnelHelper = False
        ShowNaturalHelper = False
        ShowCapacityHelper = False
        ShowInfoHelper = False
        TunnelHelperString = ""
        CapacityHelperString = ""
        NaturalHelperString = ""
        InfoHelperString = ""
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the first call does work, so a second Dispose does nothing. After disposal both
        ' cycle lists are Nothing and any access to them throws.
        If Not Me.disposedValue Then
            If disposing Then
                CycleHelperStrings.Clear()
                ShowCycleHelpers.Clear()
                CycleHelperStrings = Nothing
                ShowCycleHelpers = Nothing

            End If

        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
