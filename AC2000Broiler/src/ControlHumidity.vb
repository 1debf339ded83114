Imports SolnoLio
Imports DalnoMex

''' <summary>
''' This class derives from cTable directly, not from cAC2000Table like the other tables.
''' </summary>
Public Class ControlHumidity
    Inherits cTable

    Private m_intTargetHumidity As Byte

    Private m_intTargetCO2 As Short

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 12

        m_strTableName = "Humidity"
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' This method handle convert the byte array to struct and visa versa.
    ''' </summary>
    ''' <param name="data_direction">Indicate about the flow of convert. Struct to convert buffer or buffer to struct.</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Only versions 1 and 2 are handled. For any other version nothing is copied, and the row
        ' count is not set.
        Select Case Table_Version
            Case 1     '14.5.2018 Added for AC4000
                CopyDataVer1(data_direction)
            Case 2     '14.5.2018 Added for AC4000
                CopyDataVer2(data_direction)
        End Select
    End Sub


    Private Sub CopyDataVer1(data_direction As DataDirection)
        Dim _step As Integer = 1
        Utilities.ElementConverter(conv_buf, m_intTargetHumidity, data_direction, _step, IsBigEndian)
    End Sub

    Private Sub CopyDataVer2(data_direction As DataDirection)
        Dim _step As Integer = 1
        ' In version 2 the buffer holds CO2 before humidity, while the grid shows humidity in row
        ' 0 and CO2 in row 1.
        Utilities.ElementConverter(conv_buf, m_intTargetCO2, data_direction, _step, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_intTargetHumidity, data_direction, _step, IsBigEndian)
    End Sub

    ''' <summary>
    ''' This method handle the rows and cols number of the current table.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        Select Case Table_Version
            Case 1     '14.5.2018 Added for AC4000
                m_intTableTotalRows = 1
            Case 2     '14.5.2018 Added for AC4000
                m_intTableTotalRows = 2
        End Select
    End Sub

    ''' <summary>
    ''' This method handle the conversion between the structure property to the suitable table.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <param name="SelectedLang">Represent the user language.</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        Select Case Table_Version
            Case 1     '14.5.2018 Added for AC4000
                UpdateDataGridVer1(dg_table)
            Case 2     '14.5.2018 Added for AC4000
                UpdateDataGridVer2(dg_table)
        End Select

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        dg_table(0, 1) = m_intTargetHumidity
        UpdateHelpArray(dg_table)
    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        dg_table(0, 1) = m_intTargetHumidity
        dg_table(1, 1) = m_intTargetCO2
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' This method handle the conversion of table values into structure fields.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <param name="AbortTransmit">Represent the abort communication flag.</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1     '14.5.2018 Added for AC4000
                UpdateStructVer1(dg_table)  '14.5.2018 Added for AC4000
            Case 2     '14.5.2018 Added for AC4000
                UpdateStructVer2(dg_table)
        End Select
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)

        ' m_intTargetHumidity is a Byte, so the cell must hold a value in 0..255. m_intTargetCO2
        ' is a Short.
        m_intTargetHumidity = dg_table(0, 1)

    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As datagridTable)
        m_intTargetHumidity = dg_table(0, 1)
        m_intTargetCO2 = dg_table(1, 1)
    End Sub
End Class
