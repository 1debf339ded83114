' Defines three equipment settings tables that derive from cPlatinumProTable and share one
' pattern. CopyData moves struct fields to or from conv_buf through ElementConverterA, at fixed
' byte widths and in a fixed order. SetRowsAndColsNum sizes the grid.
' ConvertDataFromStructureToDataTable writes the struct into column 1 of the grid, and
' UpdateStruct reads that column back into the struct. The struct or field is the state that links
' the buffer side to the grid side.
Imports System.Math
Imports ProductionCurveDataClass
Imports DalnoMex
Imports DevicesControllerConfClass

#Region "Sys_FeedersAndDrinkers"

Public Class Sys_FeedersAndDrinkers
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds the values both for the buffer transfer and for the grid, so the grid shows whatever
    ''' the last CopyData or UpdateStruct call left here.
    ''' </summary>
    Public m_structFeedDrink As Sys_FeedersAndDrinkers_Struct
    Private install_setup As Setup

    Public Sub New()
        m_intTableCommandID = 138
        _ShowColumnsHeader = False
        m_strTableName = "PP_Set_Feeders_Drinkers"
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        CopyDataVer(data_direction)

    End Sub

    ''' <summary>
    ''' The order of these calls fixes the byte layout: four 1-byte fields, then a 2-byte
    ''' adjust_time, for 6 bytes in all. Reordering them or changing a width would shift every later
    ''' field in conv_buf.
    ''' </summary>
    Private Sub CopyDataVer(ByVal data_direction As DataDirection)

        Dim byteLen As Integer = 1

        ElementConverterA(conv_buf, m_structFeedDrink.feed_of_line, data_direction, byteLen)
        ElementConverterA(conv_buf, m_structFeedDrink.feeder_time, data_direction, byteLen)
        ElementConverterA(conv_buf, m_structFeedDrink.drinker_time, data_direction, byteLen)
        ElementConverterA(conv_buf, m_structFeedDrink.feed_line_time, data_direction, byteLen)

        byteLen = 2

        ElementConverterA(conv_buf, m_structFeedDrink.adjust_time, data_direction, byteLen)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 5
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        UpdateDataGridVer(dg_table)


    End Sub
    ''' <summary>
    ''' Column 0 holds label keys and column 1 holds values. Only the two line-lift label keys
    ''' depend on the length unit.
    ''' </summary>
    Private Sub UpdateDataGridVer(ByRef dg_table As datagridTable)

        dg_table(0, 0) = "FeedDrink_Day"
        dg_table(1, 0) = "FeedDrink_windowpos"
        dg_table(2, 0) = "FeedDrink_windowtime"
        If LengthUnit = LengthUnits.cm Then
            dg_table(3, 0) = "FeedDrink_feeder_linelift_cm"
            dg_table(4, 0) = "FeedDrink_drinker_linelift_cm"
        Else
            dg_table(3, 0) = "FeedDrink_feeder_linelift_inch"
            dg_table(4, 0) = "FeedDrink_drinker_linelift_inch"

        End If


        ' Row 0 shows adjust_time converted by FromNumToTime, and UpdateStructVer turns it back
        ' with FromTimeToNum, so the two conversions must stay inverses.
        dg_table(0, 1) = FromNumToTime(m_structFeedDrink.adjust_time)
        dg_table(1, 1) = m_structFeedDrink.feed_of_line
        dg_table(2, 1) = m_structFeedDrink.feeder_time
        dg_table(3, 1) = m_structFeedDrink.feed_line_time
        dg_table(4, 1) = m_structFeedDrink.drinker_time
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer(dg_table)
    End Sub
    ''' <summary>
    ''' Reads rows 0 to 4 of column 1 in the same row-to-field mapping that UpdateDataGridVer
    ''' writes.
    ''' </summary>
    Private Sub UpdateStructVer(ByVal dg_table As datagridTable)
        m_structFeedDrink.adjust_time = FromTimeToNum(dg_table(0, 1))
        m_structFeedDrink.feed_of_line = dg_table(1, 1)
        m_structFeedDrink.feeder_time = dg_table(2, 1)
        m_structFeedDrink.feed_line_time = dg_table(3, 1)
        m_structFeedDrink.drinker_time = dg_table(4, 1)

    End Sub
    ''' <summary>
    ''' Fills the shared m_objNumricMinMaxValue object and returns it, so each call overwrites the
    ''' limits from the previous call.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        Dim MinVal As Object = 0
        Dim MaxVal As Object = 0

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""


        ' Rows not listed here keep the default range of 0 to 0.
        Select Case row_num
            Case 2
                MinVal = 0
                MaxVal = 250
            Case 3, 5, 7
                MinVal = 0
                MaxVal = 99
        End Select

        m_objNumricMinMaxValue.MaxValue = MaxVal
        m_objNumricMinMaxValue.MinValue = MinVal
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean

        Try

            ' Removes the label rows of the unit not in use, so only one pair of line-lift rows
            ' stays. Any exception makes the method return False instead of propagating.
            If length_unit = LengthUnits.cm Then


                RemoveRowMDTByFieldName("FeedDrink_feeder_linelift_inch")
                RemoveRowMDTByFieldName("FeedDrink_drinker_linelift_inch")

            Else

                RemoveRowMDTByFieldName("FeedDrink_feeder_linelift_cm")
                RemoveRowMDTByFieldName("FeedDrink_drinker_linelift_cm")

            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

End Class

#End Region

''' <summary>
''' Carries a single byte, IsAC, shown in a one-row grid. Every method acts only when Table_Version
''' is 1; for any other version nothing is copied or shown.
''' </summary>
Public Class Sys_RelayLayout
    Inherits cPlatinumProTable

    Dim IsAC As Byte

    Public Sub New()
        m_intTableCommandID = 63
        _ShowColumnsHeader = False
        m_strTableName = "TableName_RelayLayout"
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then CopyDataVer1(data_direction)
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim byteLen As Integer = 1

        ElementConverterA(conv_buf, IsAC, data_direction, byteLen)
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 1
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        If Table_Version = 1 Then UpdateDataGridVer1(dg_table)
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        dg_table(0, 1) = IsAC
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then UpdateStructVer1(dg_table)
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        IsAC = dg_table(0, 1)
    End Sub
End Class

Public Class Sys_MinimumVentTimer
    Inherits cPlatinumProTable

    Public m_structMinVent As Sys_MinVent_Struct
    Const ARRAY_SIZE As Byte = 5
    ''' <summary>
    ''' Scratch array with one 0 or 1 entry per curtain, shared by both conversion methods.
    ''' </summary>
    Dim curtains(ARRAY_SIZE - 1) As Byte


    Public Sub New()
        m_intTableCommandID = 115
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Curtain is a single byte whose bits 0 to 4 each flag one curtain.
        ElementConverterA(conv_buf, m_structMinVent.Curtain, data_direction, 1)

    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 5
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim i As Byte

        For i = 0 To 4
            ' Isolates bit i as 0 or 1. For example, Curtain = 5 gives 1, 0, 1, 0, 0, so rows 0
            ' and 2 read yes.
            curtains(i) = (m_structMinVent.Curtain And (2 ^ i)) / (2 ^ i)
        Next

        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 1) = LANG_KEY_YES_NO(curtains(i))
        Next

        UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Byte

        ' Cleared first because the loop below adds each weighted bit to it.
        m_structMinVent.Curtain = 0
        For i = 0 To 4
            ' Only the exact key "PP_No" counts as no; any other cell value sets the bit.
            If dg_table(i, 1) = "PP_No" Then
                curtains(i) = 0
            Else
                curtains(i) = 1
            End If
        Next

        ' Weights each flag by its bit value. For example, yes in rows 0 and 2 gives 1 + 4 = 5,
        ' and all five yes gives 31.
        curtains(0) *= 1
        curtains(1) *= 2
        curtains(2) *= 4
        curtains(3) *= 8
        curtains(4) *= 16

        For i = 0 To 4
            m_structMinVent.Curtain += curtains(i)
        Next
    End Sub
End Class
