' Adapts the base Setup table for layers by removing the PP_Instl_Setup9 parameter, placing the
' tunnel and history-resolution rows at 8 and 9, and, for table version 1, dropping one row from
' the base row count.
Imports DalnoMex.Utilities

Public Class SetupLayers
    Inherits PlatinumPro.Setup

    Public Sub New()
        MyBase.New()
        Me.m_strListParamLanguage.Remove("PP_Instl_Setup9")
        m_intTunnelRow = 8
        m_intHistoryResolutionRow = 9
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        MyBase.SetRowsAndColsNum()

        ' Every version other than 1 keeps the base row count.
        Select Case Table_Version
            Case 1
                'There is no "Number of Max Ducks"
                m_intTableTotalRows -= 1
            Case Else

        End Select
    End Sub

End Class
