Imports SolnoLio
Imports DalnoMex

Public Class CalibrationFeedPulseRatio
    Inherits cAC2000Table

    Structure Calib_FeedPulse_Struct
        Dim Feed_Factor As Single
    End Structure

    Private Enum Feed_Method
        Pulse = 0
        Time
    End Enum

    Private m_structFeed_factor As Calib_FeedPulse_Struct
    Private m_objConfiguration As Configuration

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 28
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objConfiguration = CreateObjectReference("Configuration", True, True)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Only version 1 has a layout. For any other version, the buffer and the factor are left
        ' untouched.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' This method handle convert the byte array to struct and visa versa.
    ''' </summary>
    ''' <param name="data_direction">Indicate about the flow of convert. Struct to convert buffer or buffer to struct.</param>
    ''' <remarks></remarks>
    Private Sub CopyDataVer1(data_direction As DataDirection)
        Dim _step As Integer = 1
        Utilities.ElementConverter(conv_buf, m_structFeed_factor.Feed_Factor, data_direction, _step, IsBigEndian)
    End Sub

    ''' <summary>
    ''' This method handle the rows and cols number of the current table.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub

    ''' <summary>
    ''' This method handle the conversion between the structure property to the suitable table.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <param name="SelectedLang">Represent the user language.</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' This method handle the conversion between the structure property to the suitable table.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <remarks></remarks>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' The row label follows the configured feed method: 0 shows the pulse counter key, 1 the
        ' time key and any other value the error key. m_objConfiguration is set only in
        ' InitializeTable, so that must run first.
        Select Case m_objConfiguration.FeedMethod
            Case Feed_Method.Pulse
                dg_table(0, 1) = "LangKey_PulseCounter"
            Case Feed_Method.Time
                dg_table(0, 1) = "LangKey_Time"
            Case Else
                dg_table(0, 1) = "LangKey_Error"
        End Select

        ' The factor is shown with three decimals, so 1.5 appears as "1.500".
        dg_table(1, 1) = String.Format("{0:0.000}", m_structFeed_factor.Feed_Factor)
        UpdateHelpArray(dg_table)
    End Sub

End Class
