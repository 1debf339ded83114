''' <summary>
''' Reuses HK_Natural under command ID 255, hiding column headers and setting
''' m_boolReadTableSizeFromController.
''' </summary>
Public Class HK_Natural_Ver1

    Inherits HK_Natural

    Public Sub New()
        MyBase.new()

        m_intTableCommandID = 255
        _ShowColumnsHeader = False
        m_objDtForDownGrid = New DataTable
        m_boolReadTableSizeFromController = True

    End Sub

End Class
