' Holds one irrigation program record for a controller table. It moves that record between a flat
' conversion buffer and a single JSON grid cell. ProgIrrigationBase keeps the record in
' m_structProgIrrigation, which is built from general, valve, day, time and influence sections
' whose array lengths come from the class constants. CopyData walks every field in one fixed
' order, in whichever direction it is given. ConvertDataFromStructureToDataTable serializes the
' whole record into cell (0,0), and UpdateStruct deserializes it back from that cell. The fifteen
' ProgIrrigation subclasses differ only in the table command ID they set, 101 through 115.
Imports System.Web.Script.Serialization
Imports System.Runtime.InteropServices
Imports DalnoMex

Public Class ProgIrrigationBase
    Inherits cIrriProTable

    ''' <summary>
    ''' Each of these constants both sizes an array in a section constructor and bounds the matching
    ''' loop in CopyData, so changing one changes the allocated length and the number of elements
    ''' exchanged together; for example 15 gives dayWaterDosing indices 0 to 14.
    ''' </summary>
    Protected Const MAX_SEQUENCE As Byte = 15
    ''' <summary>
    ''' Shared by valves, valveProg and fertSetting, so those three arrays always have the same
    ''' length of 100 elements.
    ''' </summary>
    Protected Const MAX_VALVE_GROUP_NUM As Byte = 100
    Protected Const MAX_PLUS_QTY As Byte = 100

    ''' <summary>
    ''' Every one of the six influence tables has this many levels; CopyData walks all six with it.
    ''' </summary>
    Protected Const NUM_OF_DRAIN_INFL_TBL_LEVELS As Byte = 3
    ''' <summary>
    ''' Sizes all five TimeSection arrays, so index i describes the same time item across cycles,
    ''' startTime, maxTime, interval and radOrVpdSumLimit.
    ''' </summary>
    Protected Const MAX_TIME_SECTION_ITEM As Byte = 6

    ''' <summary>
    ''' The complete record that CopyData, InitializeTable and the JSON methods all work on, grouped
    ''' into five sections in the same order CopyData visits them.
    ''' </summary>
    <Serializable>
    Public Structure ProgIrrigationData
        Public GeneralSection As GeneralSection
        Public ValveSection As ValveSection
        Public DaySection As DaySection
        Public TimeSection As TimeSection
        Public InfluenceSection As InfluenceSection

        ''' <summary>
        ''' Dummy is ignored. A Visual Basic structure cannot declare a parameterless constructor,
        ''' so this argument is what lets the array-bearing sections be allocated; a
        ''' default-initialized record has Nothing arrays, and indexing them in CopyData would
        ''' throw.
        ''' </summary>
        Public Sub New(ByVal Dummy As Byte)
            GeneralSection = New GeneralSection()
            ValveSection = New ValveSection(0)
            DaySection = New DaySection(0)
            TimeSection = New TimeSection(0)
            InfluenceSection = New InfluenceSection(0)
        End Sub

    End Structure
    ''' <summary>
    ''' Created through the Dummy constructor so every array already has its full length before
    ''' CopyData or serialization indexes into it.
    ''' </summary>
    Public m_structProgIrrigation As New ProgIrrigationData(0)

    Public Structure GeneralSection
        Public display_percent As Byte
        Public display_factor As Byte
        Public priorityLevel As Byte
        Public dependence As Byte
        Public progNumber As UInteger
        Public activeProgNumber As UInteger
        Public factor As UShort
    End Structure

    ''' <summary>
    ''' valveQuantity is a single byte stored beside fixed 100-element arrays; the arrays are always
    ''' copied in full regardless of its value.
    ''' </summary>
    Public Structure ValveSection
        Public valveQuantity As Byte
        Public valves() As Byte
        Public valveProg() As Byte
        Public fertSetting As Byte()
        Public plus() As Byte

        ''' <summary>
        ''' Allocates 100 elements each for valves, valveProg, fertSetting and plus.
        ''' </summary>
        Public Sub New(ByVal Dummy As Byte)
            ReDim valves(MAX_VALVE_GROUP_NUM - 1)
            ReDim valveProg(MAX_VALVE_GROUP_NUM - 1)
            ReDim fertSetting(MAX_VALVE_GROUP_NUM - 1)
            ReDim plus(MAX_PLUS_QTY - 1)
        End Sub
    End Structure

    Public Structure DaySection
        Public enableCondition As Byte()
        Public daysCycle As Byte
        Public cycleDay As Byte
        Public dayWaterDosing As Byte()

        Public Sub New(ByVal Dummy As Byte)
            ' ReDim takes the upper bound, so this gives six entries (0 to 5), matching the
            ' literal 0 To 5 loop in CopyData rather than a constant; both must change together.
            ReDim enableCondition(5)
            ReDim dayWaterDosing(MAX_SEQUENCE - 1)
        End Sub
    End Structure

    Public Structure TimeSection
        Public cycleQuantityView As Byte
        Public cycles As Byte()
        Public startTime As UInteger()
        Public maxTime As UInteger()
        Public interval As UInteger()
        Public radOrVpdSumLimit As UShort()

        ''' <summary>
        ''' All five arrays get MAX_TIME_SECTION_ITEM entries, six each.
        ''' </summary>
        Public Sub New(ByVal Dummy As Byte)
            ReDim cycles(MAX_TIME_SECTION_ITEM - 1)
            ReDim startTime(MAX_TIME_SECTION_ITEM - 1)
            ReDim maxTime(MAX_TIME_SECTION_ITEM - 1)
            ReDim interval(MAX_TIME_SECTION_ITEM - 1)
            ReDim radOrVpdSumLimit(MAX_TIME_SECTION_ITEM - 1)
        End Sub
    End Structure

    Public Structure InfluenceSection
        Public irr_influence_sel As RR_Influence_Sel_T
        Public Drain_RadSum_Infl() As Drain_on_RadSum_Infl_T
        Public Drain_on_MinTime_Infl() As Drain_on_MinTime_Infl_T
        Public Drain_EC_on_EC_Infl() As Drain_EC_on_EC_Infl_T
        Public Air_Temp_on_EC_Infl() As Air_Temp_on_EC_Infl_T
        Public VPD_on_EC_Infl() As VPD_on_EC_Infl_T
        Public Radiation_on_EC_Infl() As Radiation_on_EC_Infl_T

        ''' <summary>
        ''' Gives each of the six influence tables three levels; a record built without this
        ''' constructor has these arrays as Nothing.
        ''' </summary>
        Public Sub New(ByVal Dummy As Byte)
            ReDim Drain_RadSum_Infl(NUM_OF_DRAIN_INFL_TBL_LEVELS - 1)
            ReDim Drain_on_MinTime_Infl(NUM_OF_DRAIN_INFL_TBL_LEVELS - 1)
            ReDim Drain_EC_on_EC_Infl(NUM_OF_DRAIN_INFL_TBL_LEVELS - 1)
            ReDim Air_Temp_on_EC_Infl(NUM_OF_DRAIN_INFL_TBL_LEVELS - 1)
            ReDim VPD_on_EC_Infl(NUM_OF_DRAIN_INFL_TBL_LEVELS - 1)
            ReDim Radiation_on_EC_Infl(NUM_OF_DRAIN_INFL_TBL_LEVELS - 1)
        End Sub

    End Structure

    ''' <summary>
    ''' Six byte selectors, one per influence table, copied in declaration order before any table
    ''' level.
    ''' </summary>
    Public Structure RR_Influence_Sel_T
        Public rad_on_EC_Selas As Byte
        Public drain_on_RadSum_Sel As Byte
        Public drain_on_MinTime_Sel As Byte
        Public drain_Ec_on_Ec_Sel As Byte
        Public vpd_on_Ec_Sel As Byte
        Public airTemp_on_Ec_Sel As Byte
    End Structure

    ''' <summary>
    ''' Each influence level pairs an Integer with a Single; CopyData handles the Integer first and
    ''' then the Single for every level.
    ''' </summary>
    Public Structure Drain_on_RadSum_Infl_T
        Public drain_pct As Integer
        Public rad_sum_pct As Single
    End Structure

    Public Structure Drain_on_MinTime_Infl_T
        Public drain_pct As Integer
        Public min_time_pct As Single
    End Structure

    Public Structure Drain_EC_on_EC_Infl_T
        Public EC_drain As Integer
        Public EC_pct As Single
    End Structure

    Public Structure Air_Temp_on_EC_Infl_T
        Public Air_Temp As Integer
        Public EC_pct As Single
    End Structure

    Public Structure VPD_on_EC_Infl_T
        Public Vpd As Integer
        Public EC_pct As Single
    End Structure

    Public Structure Radiation_on_EC_Infl_T
        Public Radiation As Integer
        Public EC_pct As Single
    End Structure

    Public Sub New()

        MyBase.New()
        ' Set after the base constructor runs, so this value replaces whatever the base left in
        ' m_enumTableVersion.
        m_enumTableVersion = TableVersion.ClassV1

    End Sub

    ''' <summary>
    ''' Returns an empty string for every instance.
    ''' </summary>
    Overrides Function TableMenuCanBeDisplay() As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' The base initialization runs first; the sizes are assigned afterwards, so these are the
    ''' values this method leaves in place.
    ''' </summary>
    Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object,
                                  Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet,
                               RelatedObjects)

        ' The size is taken from the current record, which at this point holds the fully allocated
        ' arrays from the field initializer.
        struct_size = Utilities.sizeof(m_structProgIrrigation)

        ' The table holds exactly one record, so the total data size equals the record size.
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize

    End Sub

    ''' <summary>
    ''' Every field is passed to ElementConverterA in one fixed order whichever way data_direction
    ''' points, so adding, removing or reordering a call changes the sequence for both reads and
    ''' writes.
    ''' </summary>
    Overrides Sub CopyData(data_direction As DataDirection)

        Dim howmanybytes As Integer = 1

        ' General section: seven calls, four bytes, then progNumber, activeProgNumber and factor.
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.GeneralSection.display_percent, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.GeneralSection.display_factor, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.GeneralSection.priorityLevel, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.GeneralSection.dependence, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.GeneralSection.progNumber, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.GeneralSection.activeProgNumber, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.GeneralSection.factor, data_direction, howmanybytes)

        ' Valve section: the quantity byte and then each whole array, giving 1 + 3 × 100 + 100 =
        ' 401 calls.
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.ValveSection.valveQuantity, data_direction, howmanybytes)
        For i As Integer = 0 To MAX_VALVE_GROUP_NUM - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.ValveSection.valves(i), data_direction, howmanybytes)
        Next
        For i As Integer = 0 To MAX_VALVE_GROUP_NUM - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.ValveSection.valveProg(i), data_direction, howmanybytes)
        Next
        For i As Integer = 0 To MAX_VALVE_GROUP_NUM - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.ValveSection.fertSetting(i), data_direction, howmanybytes)
        Next
        For i As Integer = 0 To MAX_PLUS_QTY - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.ValveSection.plus(i), data_direction, howmanybytes)
        Next

        ' Day section: six enable conditions, daysCycle, cycleDay, then fifteen dosing entries, 23
        ' calls in all.
        For i As Integer = 0 To 5
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.DaySection.enableCondition(i), data_direction, howmanybytes)
        Next
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.DaySection.daysCycle, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.DaySection.cycleDay, data_direction, howmanybytes)

        For i As Integer = 0 To MAX_SEQUENCE - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.DaySection.dayWaterDosing(i), data_direction, howmanybytes)
        Next

        ' Time section: the view byte, then each per-item array in turn (all six cycles, then all
        ' six start times, and so on), not item by item.
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.TimeSection.cycleQuantityView, data_direction, howmanybytes)
        For i As Integer = 0 To MAX_TIME_SECTION_ITEM - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.TimeSection.cycles(i), data_direction, howmanybytes)
        Next
        For i As Integer = 0 To MAX_TIME_SECTION_ITEM - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.TimeSection.startTime(i), data_direction, howmanybytes)
        Next
        For i As Integer = 0 To MAX_TIME_SECTION_ITEM - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.TimeSection.maxTime(i), data_direction, howmanybytes)
        Next
        For i As Integer = 0 To MAX_TIME_SECTION_ITEM - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.TimeSection.interval(i), data_direction, howmanybytes)
        Next
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.TimeSection.radOrVpdSumLimit, data_direction, howmanybytes)

        ' Influence section: six selector bytes, then six tables of three levels with two fields
        ' each, giving 6 + 36 = 42 calls.
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.irr_influence_sel.rad_on_EC_Selas, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.irr_influence_sel.drain_on_RadSum_Sel, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.irr_influence_sel.drain_on_MinTime_Sel, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.irr_influence_sel.drain_Ec_on_Ec_Sel, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.irr_influence_sel.vpd_on_Ec_Sel, data_direction, howmanybytes)
        Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.irr_influence_sel.airTemp_on_Ec_Sel, data_direction, howmanybytes)
        ' Within each table the two fields of one level are exchanged before the next level.
        For i As Integer = 0 To NUM_OF_DRAIN_INFL_TBL_LEVELS - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.Drain_RadSum_Infl(i).drain_pct, data_direction, howmanybytes)
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.Drain_RadSum_Infl(i).rad_sum_pct, data_direction, howmanybytes)
        Next
        For i As Integer = 0 To NUM_OF_DRAIN_INFL_TBL_LEVELS - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.Drain_on_MinTime_Infl(i).drain_pct, data_direction, howmanybytes)
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.Drain_on_MinTime_Infl(i).min_time_pct, data_direction, howmanybytes)
        Next
        For i As Integer = 0 To NUM_OF_DRAIN_INFL_TBL_LEVELS - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.Drain_EC_on_EC_Infl(i).EC_drain, data_direction, howmanybytes)
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.Drain_EC_on_EC_Infl(i).EC_pct, data_direction, howmanybytes)
        Next
        For i As Integer = 0 To NUM_OF_DRAIN_INFL_TBL_LEVELS - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.Air_Temp_on_EC_Infl(i).Air_Temp, data_direction, howmanybytes)
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.Air_Temp_on_EC_Infl(i).EC_pct, data_direction, howmanybytes)
        Next
        For i As Integer = 0 To NUM_OF_DRAIN_INFL_TBL_LEVELS - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.VPD_on_EC_Infl(i).Vpd, data_direction, howmanybytes)
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.VPD_on_EC_Infl(i).EC_pct, data_direction, howmanybytes)
        Next
        For i As Integer = 0 To NUM_OF_DRAIN_INFL_TBL_LEVELS - 1
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.Radiation_on_EC_Infl(i).Radiation, data_direction, howmanybytes)
            Utilities.ElementConverterA(conv_buf, m_structProgIrrigation.InfluenceSection.Radiation_on_EC_Infl(i).EC_pct, data_direction, howmanybytes)
        Next

    End Sub

    ''' <summary>
    ''' Sets the Row and Col numbers
    ''' </summary>
    Overrides Sub SetRowsAndColsNum()

        ' The whole record is carried as one JSON string, so the grid has a single cell.
        m_intTableTotalColumns = 1

        m_intTableTotalRows = 1

    End Sub

    ''' <summary>
    ''' Returns True without building anything.
    ''' </summary>
    Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang,
                                  Optional ByVal isWeb As Boolean = False) As Boolean

        Try

            Return True

        Catch ex As Exception

            Utilities.WriteErrorToFile("HK_ProgramStatus", "PrepareMDT", 0, 0, ex.Message)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' On any exception the error is logged and swallowed, so dg_table may be left without the
    ''' record.
    ''' </summary>
    Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable,
                                                      ByVal SelectedLanguage As Lang)

        Try
            ' JavaScriptSerializer writes the public fields of every section, including the
            ' full-length arrays, into one JSON string.
            Dim ssm As New JavaScriptSerializer()
            Dim json = ssm.Serialize(m_structProgIrrigation)

            ' The JSON goes into row 0, column 0, the same cell UpdateStruct reads back.
            dg_table.AddData(json, 0, 0)
            ' Runs after the data is added; help_array later supplies the previous cell value in
            ' CheckValidation.
            MyBase.UpdateHelpArray(dg_table)

        Catch ex As Exception
            Utilities.WriteErrorToFile("Water Heating", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Reverses ConvertDataFromStructureToDataTable by reading the JSON from the single grid cell.
    ''' </summary>
    Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Try

            Dim ssm As New System.Web.Script.Serialization.JavaScriptSerializer()
            ' Deserialize completes before the field is touched, so a malformed cell throws here
            ' and the existing record is kept.
            Dim ssa = ssm.Deserialize(Of ProgIrrigationData)(dg_table.TheDataTable.Rows(0).ItemArray(0))

            ' Replaces the whole record at once; later calls to CopyData send these values.
            m_structProgIrrigation = ssa

        Catch ex As Exception
            Utilities.WriteErrorToFile("Selector", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The first ItemArray index is read as the cell content, not a column name.
    ''' </summary>
    Overrides Function CheckValidation(ByVal value As String,
                                       ByVal row_num As Integer,
                                       ByVal col_num As Integer,
                                       ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim error_code As CheckValidErrorCodes

        ' Reset receives the pre-change table before any validation runs.
        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        '
        ' Perform default validation. If an error - returns the validation result
        '
        error_code = MyBase.CheckDefaultValidation(value)
        ' On a default-validation error the result is returned as Reset and the base check left
        ' it, without writing help_array.
        If error_code <> CheckValidErrorCodes.NO_ERROR Then
            Return m_objCheckValidationResult
        End If

        If (value.ToString() = "") Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        End If

        If (Not Utilities.CheckMinus(value) Or Not IsNumeric(value)) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        End If

        ' The accepted value is stored in the change set and in help_array, so help_array holds
        ' the latest accepted value for this cell.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value
        Return m_objCheckValidationResult

    End Function

    ''' <summary>
    ''' Reports a range of 0 to 0 with an empty message for every cell, whatever row, column or unit
    ''' settings are passed.
    ''' </summary>
    Overrides Function GetMinMaxValue(ByVal row_num As Integer,
                                      ByVal col_num As Integer,
                                      ByVal dt_table As DataTable,
                                      ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Return m_objNumricMinMaxValue

    End Function

End Class

''' <summary>
''' Each ProgIrrigation subclass only sets its table command ID after the base constructor; here
''' 101, and the numbered classes follow as 102 to 115.
''' </summary>
Public Class ProgIrrigation
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 101

    End Sub

End Class
Public Class ProgIrrigation2
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 102

    End Sub

End Class
Public Class ProgIrrigation3
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 103

    End Sub

End Class
Public Class ProgIrrigation4
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 104

    End Sub

End Class
Public Class ProgIrrigation5
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 105

    End Sub

End Class
Public Class ProgIrrigation6
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 106

    End Sub

End Class
Public Class ProgIrrigation7
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 107

    End Sub

End Class
Public Class ProgIrrigation8
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 108

    End Sub

End Class
Public Class ProgIrrigation9
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 109

    End Sub

End Class
Public Class ProgIrrigation10
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 110

    End Sub

End Class
Public Class ProgIrrigation11
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 111

    End Sub

End Class
Public Class ProgIrrigation12
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 112

    End Sub

End Class
Public Class ProgIrrigation13
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 113

    End Sub

End Class
Public Class ProgIrrigation14
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 114

    End Sub

End Class
''' <summary>
''' Last of the fifteen subclasses, using command ID 115.
''' </summary>
Public Class ProgIrrigation15
    Inherits ProgIrrigationBase

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 115

    End Sub

End Class
