' Holds one radiant-heater settings table and moves it between a conversion buffer, a structure
' and a display grid. CopyData reads or writes the structure against conv_buf in a fixed field
' order that depends on Table_Version: versions 1 and 65 carry one shared Rad_Diff, and other
' versions carry 24 per-heater values plus the RadLowSet flag. InsertDataToTableRows builds named
' grid rows from the structure, and UpdateStructFromDataTable reads them back by the same names,
' so row names in the two methods must match. PrepareMDT drops rows Rad_Diff_2 to Rad_Diff_24 when
' RadLowSet is 0, matching the rows the grid builder leaves out. Option Strict Off lets grid
' values be assigned to Byte and Single fields without explicit conversions.
Option Strict Off
Imports DalnoMex
Imports SolnoLio

Public Class Sys_RadiantHeaters

    Inherits cPlatinumProTable
    ''' <summary>
    ''' Public structure field, so callers can also read or change settings directly. Because it is
    ''' a value type, the CopyData and grid methods change this field in place.
    ''' </summary>
    Public m_structRadiantHeaters As Sys_RadiantHeaters_Struct
    'Max number of Radiant Heater
    Private Const TOTAL_RAD_HEATERS As Byte = 24

    ''' <summary>
    ''' Sets the base-class table identifiers and allocates the per-heater array before any other
    ''' method can index it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 102
        ' Structures do not allocate their arrays, so without this call Rad_Diff_New is Nothing.
        ' The CopyData loop and every Rad_Diff_New access in the grid methods would then throw a
        ' NullReferenceException.
        m_structRadiantHeaters.Initialize()
        m_strTableName = "PB_Menu_S_8_8"
    End Sub

    Public Structure Sys_RadiantHeaters_Struct

        Dim Ignition_Rad_Time As Byte
        ''' <summary>
        ''' Never shown in the grid. In the newer CopyData layout it fills two buffer slots, so on a
        ''' read the value from the later slot is the one that remains.
        ''' </summary>
        Dim Dummy As Byte
        ''' <summary>
        ''' Used only by the non-1/65 layout. Like Dummy, it fills two slots, and the later one wins
        ''' on a read.
        ''' </summary>
        Dim Dummyint As Short
        ''' <summary>
        ''' Moved to and from the buffer only by the version 1 and 65 branch of CopyData.
        ''' UpdateStructFromDataTable still tries to read it from the grid for every version when
        ''' the vent mode is 0.
        ''' </summary>
        Dim Rad_Diff As Single
        ''' <summary>
        ''' One value per heater. Element i is shown in grid row "Rad_Diff_" &amp; (i + 1), so
        ''' element 0 is row Rad_Diff_1 and element 23 is row Rad_Diff_24.
        ''' </summary>
        Dim Rad_Diff_New() As Single
        Dim High_Rad_Diff As Single
        ''' <summary>
        ''' When this is 1, the grid shows all 24 per-heater rows. When it is 0, PrepareMDT removes
        ''' rows 2 to 24. Any other value keeps rows in PrepareMDT, but InsertDataToTableRows still
        ''' adds only Rad_Diff_1.
        ''' </summary>
        Dim RadLowSet As Byte
        Public Sub Initialize()
            ' ReDim with 23 gives 24 elements (0 to 23). This count must stay equal to
            ' TOTAL_RAD_HEATERS and to the 24 named rows, or the CopyData loop or the row mapping
            ' goes out of range.
            ReDim Rad_Diff_New(23)
        End Sub

    End Structure

    ''' <summary>
    ''' Its fields follow the same order as the version 1 and 65 branch of CopyData, with no
    ''' Dummyint, per-heater array or RadLowSet.
    ''' </summary>
    Public Structure Sys_RadiantHeaters_Old

        Dim Ignition_Rad_Time As Byte
        Dim Dummy As Byte
        Dim Rad_Diff As Single
        Dim High_Rad_Diff As Single

    End Structure

    ''' <summary>
    ''' Read-only outside the class. The value changes only through the public structure field,
    ''' CopyData or UpdateStructFromDataTable.
    ''' </summary>
    Public ReadOnly Property RadLowSet As Byte
        Get
            Return m_structRadiantHeaters.RadLowSet
        End Get
    End Property

    ''' <summary>
    ''' data_direction decides whether each converter call fills the local from conv_buf or writes
    ''' the local into it. Each field is copied into a local and then assigned back after the call,
    ''' so the field ends up holding whatever the converter left there. The call sequence is the
    ''' buffer layout, so reordering or removing a call shifts every later field.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)

        Select Case Me.Table_Version
            ' Versions 1 and 65 share the older short layout: Ignition_Rad_Time, Dummy, Rad_Diff,
            ' High_Rad_Diff.
            Case 1, 65
                ' The same len of 1 is passed for every scalar, and each array element is
                ' converted on its own call.
                Dim len As Integer = 1
                Dim tempVar = m_structRadiantHeaters.Ignition_Rad_Time
                Utilities.ElementConverterA(conv_buf, tempVar, data_direction, len)
                m_structRadiantHeaters.Ignition_Rad_Time = tempVar
                ' tempVar is reused for Dummy because both fields hold Byte data.
                tempVar = m_structRadiantHeaters.Dummy
                Utilities.ElementConverterA(conv_buf, tempVar, data_direction, len)
                m_structRadiantHeaters.Dummy = tempVar

                ' A second local is used for the Single fields so they do not go through the
                ' variable used for the Byte fields.
                Dim tempVar2 = m_structRadiantHeaters.Rad_Diff
                Utilities.ElementConverterA(conv_buf, tempVar2, data_direction, len)
                m_structRadiantHeaters.Rad_Diff = tempVar2
                tempVar2 = m_structRadiantHeaters.High_Rad_Diff
                Utilities.ElementConverterA(conv_buf, tempVar2, data_direction, len)
                m_structRadiantHeaters.High_Rad_Diff = tempVar2
            Case Else

                ' Every other version uses this layout: Ignition_Rad_Time, Dummy, Dummyint, 24
                ' per-heater Singles, High_Rad_Diff, RadLowSet, Dummy, Dummyint. Rad_Diff is not
                ' part of it.
                Dim len As Integer = 1
                Dim tempVar = m_structRadiantHeaters.Ignition_Rad_Time
                Utilities.ElementConverterA(conv_buf, tempVar, data_direction, len)
                m_structRadiantHeaters.Ignition_Rad_Time = tempVar
                tempVar = m_structRadiantHeaters.Dummy
                Utilities.ElementConverterA(conv_buf, tempVar, data_direction, len)
                m_structRadiantHeaters.Dummy = tempVar
                ' Declared explicitly as Short so the converter receives a Short for this slot.
                Dim tempVarShort As Short = m_structRadiantHeaters.Dummyint
                Utilities.ElementConverterA(conv_buf, tempVarShort, data_direction, len)
                m_structRadiantHeaters.Dummyint = tempVarShort

                Dim tempVar2 As Single
                ' Runs TOTAL_RAD_HEATERS times, for indexes 0 through 23. This relies on
                ' Initialize having sized Rad_Diff_New to at least 24 elements.
                For i As Byte = 0 To TOTAL_RAD_HEATERS - 1
                    tempVar2 = m_structRadiantHeaters.Rad_Diff_New(i)
                    Utilities.ElementConverterA(conv_buf, tempVar2, data_direction, len)
                    m_structRadiantHeaters.Rad_Diff_New(i) = tempVar2
                Next
                tempVar2 = m_structRadiantHeaters.High_Rad_Diff
                Utilities.ElementConverterA(conv_buf, tempVar2, data_direction, len)
                m_structRadiantHeaters.High_Rad_Diff = tempVar2

                ' RadLowSet comes after High_Rad_Diff in the buffer, so on a read it is known only
                ' after all heater values have been filled.
                tempVar = m_structRadiantHeaters.RadLowSet
                Utilities.ElementConverterA(conv_buf, tempVar, data_direction, len)
                m_structRadiantHeaters.RadLowSet = tempVar
                ' The trailing pad reuses the same Dummy and Dummyint fields as the leading pad,
                ' so a write sends the same values in both places.
                tempVar = m_structRadiantHeaters.Dummy
                Utilities.ElementConverterA(conv_buf, tempVar, data_direction, len)
                m_structRadiantHeaters.Dummy = tempVar
                tempVarShort = m_structRadiantHeaters.Dummyint
                Utilities.ElementConverterA(conv_buf, tempVarShort, data_direction, len)
                m_structRadiantHeaters.Dummyint = tempVarShort

        End Select

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    ''' <summary>
    ''' Trims grid rows to match what InsertDataToTableRows adds. It returns True when it finishes,
    ''' even if nothing was removed.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try

            ' Only exactly 0 triggers removal. Rad_Diff_1 is kept, so one shared value stays
            ' editable.
            If m_structRadiantHeaters.RadLowSet = 0 Then

                Me.RemoveRowMDTByFieldName("Rad_Diff_2")
                Me.RemoveRowMDTByFieldName("Rad_Diff_3")
                Me.RemoveRowMDTByFieldName("Rad_Diff_4")
                Me.RemoveRowMDTByFieldName("Rad_Diff_5")
                Me.RemoveRowMDTByFieldName("Rad_Diff_6")
                Me.RemoveRowMDTByFieldName("Rad_Diff_7")
                Me.RemoveRowMDTByFieldName("Rad_Diff_8")
                Me.RemoveRowMDTByFieldName("Rad_Diff_9")
                Me.RemoveRowMDTByFieldName("Rad_Diff_10")
                Me.RemoveRowMDTByFieldName("Rad_Diff_11")
                Me.RemoveRowMDTByFieldName("Rad_Diff_12")
                Me.RemoveRowMDTByFieldName("Rad_Diff_13")
                Me.RemoveRowMDTByFieldName("Rad_Diff_14")
                Me.RemoveRowMDTByFieldName("Rad_Diff_15")
                Me.RemoveRowMDTByFieldName("Rad_Diff_16")
                Me.RemoveRowMDTByFieldName("Rad_Diff_17")
                Me.RemoveRowMDTByFieldName("Rad_Diff_18")
                Me.RemoveRowMDTByFieldName("Rad_Diff_19")
                Me.RemoveRowMDTByFieldName("Rad_Diff_20")
                Me.RemoveRowMDTByFieldName("Rad_Diff_21")
                Me.RemoveRowMDTByFieldName("Rad_Diff_22")
                Me.RemoveRowMDTByFieldName("Rad_Diff_23")
                Me.RemoveRowMDTByFieldName("Rad_Diff_24")

            End If

            Return True

        Catch ex As Exception
            ' Any exception from a removal is logged under the class label and method name, then
            ' False is returned. Removals after the failing one are skipped.
            WriteErrorToFile("Sys_Rad_Heater", "PrepareMDT", 0, 0, ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes by fixed row index, not by row name, so rows 8, 9 and 10 in column 1 must be where
    ''' these three values sit in the grid.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        ' Both diffs go through DiffToView for display, while Ignition_Rad_Time is written
        ' unchanged.
        dg_table(8, 1) = DiffToView(m_structRadiantHeaters.Rad_Diff)
        dg_table(9, 1) = DiffToView(m_structRadiantHeaters.High_Rad_Diff)
        dg_table(10, 1) = m_structRadiantHeaters.Ignition_Rad_Time

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

    ''' <summary>
    ''' Adds each row as a label key in column 0 and a value in column 1. The call to increase
    ''' inside the value line is the only place row_num changes here. row_num is ByRef, so the
    ''' caller continues from the row after the last one added.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)

        ' In any vent mode other than 0, no rows are added and row_num is left unchanged.
        If Me.VentMode <> 0 Then
            Exit Sub
        End If
        Select Case Me.Table_Version

            Case 1, 65
                With dg_table
                    .AddRow()
                    .Item(row_num, 0) = "SysPar_RadHeat_Rad_Diff"
                    ' Diff values go through DiffToView. UpdateStructFromDataTable applies
                    ' DiffToTransmit when it reads them back.
                    .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff)
                    .AddRow()
                    .Item(row_num, 0) = "SysPar_RadHeat_High_Rad_Diff"
                    .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.High_Rad_Diff)
                    .AddRow()
                    .Item(row_num, 0) = "SysPar_RadHeat_Ignition_Rad_Time"
                    .Item(increase(row_num), 1) = m_structRadiantHeaters.Ignition_Rad_Time
                End With
            ' Newer layout: the RadLowSet flag, the ignition time, the high diff, then per-heater
            ' diffs. The shared Rad_Diff row is not added here.
            Case Else

                With dg_table
                    .AddRow()
                    .Item(row_num, 0) = "SysPar_RadHeat_Individual"
                    ' RadLowSet is shown raw. The value the user enters here is read back under
                    ' the same row name.
                    .Item(increase(row_num), 1) = m_structRadiantHeaters.RadLowSet

                    .AddRow()
                    .Item(row_num, 0) = "SysPar_RadHeat_Ignition_Rad_Time"
                    .Item(increase(row_num), 1) = m_structRadiantHeaters.Ignition_Rad_Time
                    .AddRow()
                    .Item(row_num, 0) = "SysPar_RadHeat_High_Rad_Diff"
                    .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.High_Rad_Diff)

                    ' Rad_Diff_1 is always added in this layout, whatever RadLowSet holds.
                    .AddRow()
                    .Item(row_num, 0) = "Rad_Diff_1"
                    .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(0))

                    ' Rows 2 to 24 exist only when the value stored before building the grid is
                    ' exactly 1. UpdateStructFromDataTable checks that same earlier value before
                    ' reading them.
                    If m_structRadiantHeaters.RadLowSet = 1 Then
                        .AddRow()
                        ' Each row name is one above its array index. For example, Rad_Diff_2
                        ' shows Rad_Diff_New(1) and Rad_Diff_24 shows Rad_Diff_New(23).
                        .Item(row_num, 0) = "Rad_Diff_2"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(1))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_3"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(2))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_4"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(3))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_5"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(4))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_6"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(5))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_7"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(6))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_8"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(7))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_9"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(8))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_10"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(9))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_11"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(10))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_12"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(11))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_13"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(12))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_14"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(13))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_15"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(14))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_16"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(15))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_17"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(16))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_18"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(17))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_19"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(18))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_20"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(19))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_21"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(20))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_22"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(21))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_23"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(22))

                        .AddRow()
                        .Item(row_num, 0) = "Rad_Diff_24"
                        .Item(increase(row_num), 1) = DiffToView(m_structRadiantHeaters.Rad_Diff_New(23))
                    End If

                End With
        End Select
    End Sub

    ''' <summary>
    ''' Reads edited values back from the grid by row name. Diffs go through DiffToTransmit, and the
    ''' time and flag are stored as read.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)

        ' Holds whether the grid was built with all 24 heater rows. The comparison must happen
        ' before RadLowSet is overwritten from the grid.
        Dim RadLowSet_Temp As Boolean
        'update struct with current row value
        'check Row name

        If (MyBase.m_enumVentMode = 0) Then

            ' This runs for every table version, but only the version 1 and 65 grid layout adds a
            ' row with this name.
            m_structRadiantHeaters.Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "SysPar_RadHeat_Rad_Diff"))

        End If
        ' The branch mirrors InsertDataToTableRows, so each version reads only the row names it
        ' adds.
        Select Case Me.Table_Version
            Case 1, 65
                m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "SysPar_RadHeat_High_Rad_Diff"))
                m_structRadiantHeaters.Ignition_Rad_Time = GetValueFromGridByName(dg_table, "SysPar_RadHeat_Ignition_Rad_Time")
            Case Else

                RadLowSet_Temp = (m_structRadiantHeaters.RadLowSet = 1)
                m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "SysPar_RadHeat_High_Rad_Diff"))
                m_structRadiantHeaters.Ignition_Rad_Time = GetValueFromGridByName(dg_table, "SysPar_RadHeat_Ignition_Rad_Time")
                ' The grid value is assigned straight to a Byte field. The later test and
                ' PrepareMDT treat exactly 1 and exactly 0 as the two recognised states.
                m_structRadiantHeaters.RadLowSet = GetValueFromGridByName(dg_table, "SysPar_RadHeat_Individual")
                ' Heater 1 is always read, because its row is added in every non-1/65 layout.
                m_structRadiantHeaters.Rad_Diff_New(0) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_1"))

                ' Rows 2 to 24 are read only when the setting was already 1 before this
                ' update and is 1 now. InsertDataToTableRows adds those rows only when RadLowSet
                ' was 1, so after a switch from 0 to 1 the struct keeps its stored values for
                ' heaters 2 to 24. After a switch from 1 to 0 those values are also kept and are
                ' still copied into the buffer.
                If m_structRadiantHeaters.RadLowSet = 1 And RadLowSet_Temp = True Then
                    m_structRadiantHeaters.Rad_Diff_New(1) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_2"))
                    m_structRadiantHeaters.Rad_Diff_New(2) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_3"))
                    m_structRadiantHeaters.Rad_Diff_New(3) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_4"))
                    m_structRadiantHeaters.Rad_Diff_New(4) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_5"))
                    m_structRadiantHeaters.Rad_Diff_New(5) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_6"))
                    m_structRadiantHeaters.Rad_Diff_New(6) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_7"))
                    m_structRadiantHeaters.Rad_Diff_New(7) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_8"))
                    m_structRadiantHeaters.Rad_Diff_New(8) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_9"))
                    m_structRadiantHeaters.Rad_Diff_New(9) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_10"))
                    m_structRadiantHeaters.Rad_Diff_New(10) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_11"))
                    m_structRadiantHeaters.Rad_Diff_New(11) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_12"))
                    m_structRadiantHeaters.Rad_Diff_New(12) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_13"))
                    m_structRadiantHeaters.Rad_Diff_New(13) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_14"))
                    m_structRadiantHeaters.Rad_Diff_New(14) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_15"))
                    m_structRadiantHeaters.Rad_Diff_New(15) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_16"))
                    m_structRadiantHeaters.Rad_Diff_New(16) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_17"))
                    m_structRadiantHeaters.Rad_Diff_New(17) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_18"))
                    m_structRadiantHeaters.Rad_Diff_New(18) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_19"))
                    m_structRadiantHeaters.Rad_Diff_New(19) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_20"))
                    m_structRadiantHeaters.Rad_Diff_New(20) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_21"))
                    m_structRadiantHeaters.Rad_Diff_New(21) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_22"))
                    m_structRadiantHeaters.Rad_Diff_New(22) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_23"))
                    m_structRadiantHeaters.Rad_Diff_New(23) = DiffToTransmit(GetValueFromGridByName(dg_table, "Rad_Diff_24"))
                End If
        End Select
    End Sub


End Class
