' Keeps the ammonia treatment delay, minimum off time and below-heat value in one set-point
' object, and moves them between the transfer buffer, a three-row grid and a grid read by field
' name. InitializeTable must run first, because it creates that object and takes the data size
' from it, and the other data methods read the object. CopyData fills or empties conv_buf.
' ConvertDataFromStructureToDataTable and InsertDataToTableRows write the grid, and UpdateStruct
' and UpdateStructFromDataTable read it back. CheckValidation accepts each edit as typed.
Imports ControllerConfiguration
Imports DalnoMex


''' <summary>
''' Ammonia treatment table with delay, minimum off time and below-heat settings, and no fan
''' selection. The grid rows are delay, minimum off time and below heat.
''' ConvertDataFromStructureToDataTable and UpdateStruct rely on those fixed row indexes.
''' </summary>
Public Class Sys_AmmoniaTreatmentStandard
    Inherits cPlatinumProTable
    ''' <summary>
    ''' CopyData packs these fields in declaration order, starting at buffer index 1.
    ''' </summary>
    Private Class AmmoniaTreatmentSetPoint
        Public Delay As Integer
        Public MinOffTime As Integer
        Public BelowHeat As Byte
    End Class
    Private m_structAmmonia As AmmoniaTreatmentSetPoint

    Public Sub New()
        MyBase.New()
        ' This table uses command ID 60, where the fan-selection ammonia table uses 255.
        m_intTableCommandID = 60
    End Sub
    ''' <summary>
    ''' These properties read the object created in InitializeTable and throw NullReferenceException
    ''' if it has not run yet.
    ''' </summary>
    Property AmmoniaBelowheat As Byte
        Get
            Return m_structAmmonia.BelowHeat
        End Get
        Set(value As Byte)
            m_structAmmonia.BelowHeat = value
        End Set
    End Property
    Property AmmoniaDelay As Integer
        Get
            Return m_structAmmonia.Delay
        End Get
        Set(value As Integer)
            m_structAmmonia.Delay = value
        End Set
    End Property

    Property AmmoniaMinOffTime As Integer
        Get
            Return m_structAmmonia.MinOffTime
        End Get
        Set(value As Integer)
            m_structAmmonia.MinOffTime = value
        End Set
    End Property
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_structAmmonia = New AmmoniaTreatmentSetPoint
        ' The size is taken from the object just created, so it follows the field types declared
        ' above: two Integers and one Byte.
        m_intTotalTableDataSize = [sizeof](m_structAmmonia)
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim lIndex As Integer = 1
        ' lIndex is shared by the three calls, so reordering them moves the fields within conv_buf
        ' in both directions.
        ElementConverterA(conv_buf, m_structAmmonia.Delay, data_direction, lIndex)
        ElementConverterA(conv_buf, m_structAmmonia.MinOffTime, data_direction, lIndex)
        ElementConverterA(conv_buf, m_structAmmonia.BelowHeat, data_direction, lIndex)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        dg_table(0, 1) = m_structAmmonia.Delay
        dg_table(1, 1) = m_structAmmonia.MinOffTime
        dg_table(2, 1) = m_structAmmonia.BelowHeat
        ' Called after all three cells are set, so the help array takes the values just shown.
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Each cell is converted to its field's type on assignment, so a below-heat cell above 255
        ' fails here instead of being clipped.
        m_structAmmonia.Delay = dg_table(0, 1)
        m_structAmmonia.MinOffTime = dg_table(1, 1)
        m_structAmmonia.BelowHeat = dg_table(2, 1)
    End Sub


    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)
        Dim dg_table_alias As datagridTable = dg_table
        ' Rows are added in the order that ConvertDataFromStructureToDataTable indexes them. The
        ' values are read through the properties, which need the object from InitializeTable.
        dg_table.AddRow()
        dg_table_alias(row_num, 0) = "SysPar_AmmoniaTreatment_Delay"
        dg_table_alias(increase(row_num), 1) = AmmoniaDelay
        dg_table.AddRow()
        dg_table_alias(row_num, 0) = "SysPar_AmmoniaTreatment_Cycle_MinOffTime"
        dg_table_alias(increase(row_num), 1) = AmmoniaMinOffTime
        dg_table.AddRow()
        dg_table_alias(row_num, 0) = "SysPar_AmmoniaTreatment_BelowHeat"
        dg_table_alias(increase(row_num), 1) = AmmoniaBelowheat
    End Sub

    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        ' Values are looked up by field name, not row position. These names must match the labels
        ' that InsertDataToTableRows writes.
        m_structAmmonia.Delay = GetValueFromGridByName(dg_table, "SysPar_AmmoniaTreatment_Delay", 0, 0, Nothing)
        m_structAmmonia.MinOffTime = GetValueFromGridByName(dg_table, "SysPar_AmmoniaTreatment_Cycle_MinOffTime", 0, 0, Nothing)
        m_structAmmonia.BelowHeat = GetValueFromGridByName(dg_table, "SysPar_AmmoniaTreatment_BelowHeat", 0, 0, Nothing)
    End Sub
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim minval As Object = 0
        Dim maxval As Object = 0
        ' The change table starts as a copy of the grid before the edit, so only the edited cell
        ' differs in the returned result.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.CheckValid_OK
        m_objCheckValidationResult.ErrorMsg = ""

        ' Every edit is copied into the change table as typed and reported OK. No range is checked
        ' here.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Return m_objCheckValidationResult

    End Function


End Class
