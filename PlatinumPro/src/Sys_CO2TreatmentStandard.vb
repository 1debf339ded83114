' Holds three CO2 treatment set-points (a delay, a minimum off time and a below-heat byte) for
' table command 56. It moves them between the device buffer and a three-row, two-column grid.
' InitializeTable must run first, because it creates the shared set-point object that every
' property and conversion method reads and writes. CopyData serializes or deserializes the fields
' in a fixed order. The grid methods map the fields to column 1 by row index or by label key, and
' CheckValidation screens each edited cell before it reaches the grid copy.
Imports DalnoMex
Imports ControllerConfiguration


Public Class Sys_CO2TreatmentStandard
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Delay and MinOffTime are Integers and BelowHeat is a single Byte, in the same order that
    ''' CopyData walks them.
    ''' </summary>
    Private Class CO2TreatmentSetPoint
        Public Delay As Integer
        Public MinOffTime As Integer
        Public BelowHeat As Byte
    End Class
    Dim m_structCO2 As CO2TreatmentSetPoint

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 56
    End Sub

    Public Property CO2Belowheat As Byte
        Get
            Return m_structCO2.BelowHeat
        End Get
        Set(ByVal value As Byte)
            m_structCO2.BelowHeat = value
        End Set
    End Property

    Public Property CO2Delay As Integer
        Get
            Return m_structCO2.Delay
        End Get
        Set(ByVal value As Integer)
            m_structCO2.Delay = value
        End Set
    End Property

    Public Property CO2MinOffTime As Integer
        Get
            Return m_structCO2.MinOffTime
        End Get
        Set(ByVal value As Integer)
            m_structCO2.MinOffTime = value
        End Set
    End Property
  
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Creates the set-point object that every property and grid method dereferences, so this
        ' must run before any of them; the table size is then taken from this fresh object.
        m_structCO2 = New CO2TreatmentSetPoint()
        m_intTotalTableDataSize = sizeof(m_structCO2)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Both data directions walk the same sequence from the same starting counter, so
        ' reordering these calls would shift every later field in the buffer.
        Dim ByteCounter As Integer = 1
        ElementConverterA(conv_buf, m_structCO2.Delay, data_direction, ByteCounter) 'int
        ElementConverterA(conv_buf, m_structCO2.MinOffTime, data_direction, ByteCounter) 'int
        ElementConverterA(conv_buf, m_structCO2.BelowHeat, data_direction, ByteCounter) 'byte
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Rows 0 to 2 of column 1 hold Delay, MinOffTime and BelowHeat; UpdateStruct and the row-2
        ' range check in CheckValidation rely on this same row order.
        dg_table.Item(0, 1) = m_structCO2.Delay
        dg_table.Item(1, 1) = m_structCO2.MinOffTime
        dg_table.Item(2, 1) = m_structCO2.BelowHeat

        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_structCO2.Delay = dg_table.Item(0, 1)
        m_structCO2.MinOffTime = dg_table.Item(1, 1)
        m_structCO2.BelowHeat = dg_table.Item(2, 1)
    End Sub

    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)
        Dim dg As datagridTable = dg_table

        dg_table.AddRow()
        dg.Item(row_num, 0) = "SysPar_CO2Treatment_Delay"
        dg.Item(increase(row_num), 1) = CO2Delay

        dg_table.AddRow()
        dg.Item(row_num, 0) = "SysPar_CO2Treatment_Cycle_MinOffTime"
        dg.Item(increase(row_num), 1) = CO2MinOffTime

        dg_table.AddRow()
        dg.Item(row_num, 0) = "SysPar_CO2Treatment_BelowHeat"
        dg.Item(increase(row_num), 1) = CO2Belowheat
    End Sub



    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        ' Matches the label keys written into column 0 by InsertDataToTableRows, so any renamed
        ' label must change in both places.
        m_structCO2.Delay = GetValueFromGridByName(dg_table, "SysPar_CO2Treatment_Delay", 0, 0)
        m_structCO2.MinOffTime = GetValueFromGridByName(dg_table, "SysPar_CO2Treatment_Cycle_MinOffTime", 0, 0)
        m_structCO2.BelowHeat = GetValueFromGridByName(dg_table, "SysPar_CO2Treatment_BelowHeat", 0, 0)
    End Sub

   
    ''' <summary>
    ''' A value that is not a number, or a below-heat value outside 0 to 255, is dropped and the copy
    ''' keeps the pre-change data. Any other new value goes into a copy of the pre-change data, and
    ''' the result always reports NO_ERROR.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult
        Dim cdt_value As Double = 0
        Dim cdt_row_num As Integer = 0

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""
        ' Only column 1 is screened, and rows 0 and 1 accept any number. Row 2, BelowHeat, is
        ' rounded first: 255.4 becomes 255 and passes, while 255.6 becomes 256 and is dropped.
        If col_num = 1 AndAlso (Not Double.TryParse(value, cdt_value) OrElse (row_num = 2 AndAlso (Math.Round(cdt_value) < 0 OrElse Math.Round(cdt_value) > 255))) Then
            Return m_objCheckValidationResult
        End If
        ' The raw string is stored, not the rounded number, so a row-2 edit such as 12.3 reaches
        ' the copy as typed.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value

        Return m_objCheckValidationResult
    End Function

End Class
