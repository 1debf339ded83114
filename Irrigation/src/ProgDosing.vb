' Holds the controller's fertilizer dosing programs as one fixed-layout record and moves it
' between a byte buffer and a single JSON cell of a grid table. InitializeTable builds ten program
' items of eight fertilizer slots each and sizes the record from them. CopyData walks every field
' in a fixed order to fill or read conv_buf. ConvertDataFromStructureToDataTable serializes the
' record into cell (0,0), and UpdateStruct parses that cell back. InitializeTable must run first,
' since the arrays the other methods index exist only after it.
Imports DalnoMex

Public Class ProgDosing
    Inherits SolnoLio.cIrrigationTable

#Region "Constants"
    ''' <summary>
    ''' Number of dosing programs in the record; CopyData's outer loop runs exactly this many times,
    ''' so it must agree with the buffer layout.
    ''' </summary>
    Const MAX_FERT_PROGRAM As Integer = 10
    ''' <summary>
    ''' Fertilizer slots per program; it sizes the four per-fertilizer arrays and bounds every inner
    ''' loop of CopyData.
    ''' </summary>
    Const QTY_FERTILIZER As Integer = 8
#End Region


#Region "Structures & ENUMS"

    ''' <summary>
    ''' this is the global structure for the dosing programs
    ''' </summary>
    <Serializable()> _
    Private Structure ProgDosingData
        Dim Dosing() As ProgDosingItem


        ''' <summary>
        ''' Qty is not used; the length always comes from MAX_FERT_PROGRAM, so New(5) still yields
        ''' ten items.
        ''' </summary>
        Sub New(ByVal Qty As Byte)
            ReDim Dosing(MAX_FERT_PROGRAM - 1)

            For i = 0 To Dosing.Length - 1
                Dosing(i) = New ProgDosingItem(QTY_FERTILIZER)
            Next


        End Sub




    End Structure

    ''' <summary>
    ''' CopyData converts these fields in the same order they are declared here, so reordering one
    ''' without the other shifts every later value in the buffer.
    ''' </summary>
    Private Structure ProgDosingItem

        Dim program As Byte
        Dim EC_pre_ctrl As Byte
        Dim dsply_ec_pre_cntrl As Byte
        Dim dsply_ec_trgt As Byte
        Dim dsply_ph_trgt As Byte
        Dim dsply_pr_trgt As Byte
        Dim dsply_ps_mthod As Byte
        Dim dsply_ec_mthod As Byte
        Dim dsply_ph_mthod As Byte
        Dim dsply_NotSet_Acid_Alkali As Byte
        Dim EC_pre_cntrl_status As Byte
        Dim channel() As Byte
        Dim type() As Byte
        Dim EC_method As UShort
        Dim PH_method As UShort
        Dim passive_method As UShort
        Dim fert_Time() As UInteger
        Dim fert_qty() As Single
        Dim EC As Single
        Dim PH As Single
        Dim EC_pre_target As Single


        ''' <summary>
        ''' The upper bound is Qty - 1, so Qty = 8 gives indices 0 to 7 in each of the four arrays.
        ''' </summary>
        Public Sub New(ByVal Qty As Byte)
            ReDim channel(Qty - 1)
            ReDim type(Qty - 1)
            ReDim fert_Time(Qty - 1)
            ReDim fert_qty(Qty - 1)


        End Sub

    End Structure
#End Region


    ''' <summary>
    ''' CopyData reads and writes through this field, while sizing and serialization use
    ''' m_objStructData.
    ''' </summary>
    Dim m_structDosing As ProgDosingData
    ''' <summary>
    ''' Structure assignment copies the Dosing array reference, so after InitializeTable or
    ''' UpdateStruct both fields point at the same array of items.
    ''' </summary>
    Dim m_objStructData As ProgDosingData


    '************************************************************************************
    ' Method:	    New()
    ' Description:  This is a new instance for that class 
    ' Parameters:   none
    ' Returns:      Nothing
    '************************************************************************************
    Public Sub New()

        ' The id is set here, before InitializeTable runs, and UpdateStruct also reports it when
        ' logging an error.
        m_intTableCommandID = 24
        m_enumTableVersion = DalnoMex.TableVersion.V1

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The argument is ignored by ProgDosingData, which always allocates MAX_FERT_PROGRAM
        ' items.
        m_structDosing = New ProgDosingData(MAX_FERT_PROGRAM)

        m_objStructData = m_structDosing
        ' Measured after the arrays are allocated. The record size equals the total size because
        ' the table holds a single record.
        struct_size = Utilities.sizeof(m_objStructData)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' Running offset into conv_buf. It starts at 0 and is passed to every converter call in
        ' order.
        Dim ln As Integer = 0



        For i = 0 To MAX_FERT_PROGRAM - 1

            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).program, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).EC_pre_ctrl, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).dsply_ec_pre_cntrl, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).dsply_ec_trgt, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).dsply_ph_trgt, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).dsply_pr_trgt, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).dsply_ps_mthod, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).dsply_ec_mthod, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).dsply_ph_mthod, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).dsply_NotSet_Acid_Alkali, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).EC_pre_cntrl_status, data_direction, ln, IsBigEndian)

            ' All eight channel bytes are converted first, then all eight type bytes, and only
            ' then the three UShort methods.
            For j = 0 To QTY_FERTILIZER - 1
                Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).channel(j), data_direction, ln, IsBigEndian)
            Next
            For k = 0 To QTY_FERTILIZER - 1
                Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).type(k), data_direction, ln, IsBigEndian)
            Next
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).EC_method, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).PH_method, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).passive_method, data_direction, ln, IsBigEndian)


            For j = 0 To QTY_FERTILIZER - 1
                Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).fert_Time(j), data_direction, ln, IsBigEndian)
            Next

            For k = 0 To QTY_FERTILIZER - 1
                Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).fert_qty(k), data_direction, ln, IsBigEndian)
            Next


            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).EC, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).PH, data_direction, ln, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structDosing.Dosing(i).EC_pre_target, data_direction, ln, IsBigEndian)

        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' The whole structure travels as one JSON string, so the grid is a single cell.
        m_intTableTotalColumns = 1
        m_intTableTotalRows = 1
    End Sub

    ''' <summary>
    ''' override function of data table converter from structure
    ''' </summary>
    ''' <param name="dg_table">reference of data grid table for the string to be inserted into</param>
    ''' <param name="SelectedLanguage">The language in which the response header and value should be interpreted according to</param>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)

        Dim obj_str As String
        Dim objSerializer As New System.Web.Script.Serialization.JavaScriptSerializer
        ' Fields declared with Dim in a Structure are public, so the serializer includes every
        ' program item and its arrays.
        obj_str = objSerializer.Serialize(m_objStructData)
        dg_table.AddData(obj_str, 0, 0)
        ' Keeps help_array in step with the new cell, which CheckValidation reads and updates.
        UpdateHelpArray(dg_table)

    End Sub


    ''' <summary>
    ''' this overriden function applies changes to the underlying structure from the values in the data grid table
    ''' </summary>
    ''' <param name="dg_table">reference of data grid table for the values to be inserted into the structure</param>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Dim obj_str As String
        Try
            ' If the cell is missing or its JSON does not parse, the exception is logged, and both
            ' fields keep their previous data because the assignments come after Deserialize.
            obj_str = dg_table.TheDataTable.Rows(0).ItemArray(0)
            Dim objSerializer As New System.Web.Script.Serialization.JavaScriptSerializer
            m_structDosing = objSerializer.Deserialize(Of ProgDosingData)(obj_str)
            ' Re-links the serialized copy to the newly parsed data, so later serialization and
            ' CopyData see the same programs.
            m_objStructData = m_structDosing

        Catch ex As Exception
            Utilities.WriteErrorToFile("Dosing Pump", _
                                       "UpdateStruct", _
                                       m_intControllerID, _
                                       m_intTableCommandID, _
                                       ex.ToString)
        End Try

    End Sub


    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult
        Dim temp_val As Object
        temp_val = 0
        Dim temp As Object
        temp = 0

        ' Starts the result from the table as it was before the edit.
        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        ' If the default check reports an error, its result is returned and no further checks run.
        If (CheckDefaultValidation(value) <> DalnoMex.CheckValidErrorCodes.NoError) Then
            Return m_objCheckValidationResult
        End If


        If (value.ToString = "") Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        End If


        If Not (Utilities.CheckMinus(value)) Or (Not IsNumeric(value)) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        End If

        ' The accepted value is written both to the result table and to help_array, so the next
        ' edit compares against it.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult

    End Function


End Class
