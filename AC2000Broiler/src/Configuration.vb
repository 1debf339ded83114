' Holds one controller configuration table and moves it between a raw conversion buffer, an
' in-memory record and a two-column grid. InitializeTable must run first, because it picks the
' record class from Table_Version (2, 3, or 4 and 5). Every later method reaches that record
' through late binding, so a field missing from the chosen class fails only at run time. CopyData
' walks the fields in buffer order through ElementConverter, in either direction.
' ConvertDataFromStructureToDataTable and UpdateStruct copy the same fields to and from grid rows
' in a different display order, and SetRowsAndColsNum sizes the grid to match the rows those
' methods touch.
Imports SolnoLio
Imports DalnoMex
Public Class Configuration
    Inherits cAC2000Table
    ''' <summary>
    ''' Record for version 2 tables; later versions extend it, so shared fields keep the same names
    ''' for the late-bound code below.
    ''' </summary>
    Private Class ConfigData
        Public measure As Byte
        Public speed As Byte
        Public auto_reduction As Byte
        Public feed_method As Byte
        Public tunnel_level As Byte
        Public levels As Byte
        Public zones As Byte
        Public empty_house As Byte

        ''' <summary>
        ''' open and close each hold five values, indexes 0 to 4, and every loop below runs over all
        ''' five.
        ''' </summary>
        Public open(4) As Int16
        Public close(4) As Int16
    End Class

    Private Class ConfigForVersion3
        Inherits ConfigData
        ''' <summary>
        ''' Two bytes that take the buffer and grid positions used by speed in version 2; speed
        ''' still exists on the object but is neither copied nor shown from version 3 on.
        ''' </summary>
        Public analog_out(1) As Byte
    End Class

    Private Class ConfigForVersion4
        Inherits ConfigForVersion3
        ''' <summary>
        ''' Present only for version 4 and up, where it sits right after empty_house in the buffer.
        ''' </summary>
        Public Length_Unit As Byte
        Public Capacity_unit As Byte
    End Class

    Public Sub New()
        MyBase.New()
        ' Identifies this table to the inherited cAC2000Table code and switches on enable_send_to.
        m_intTableCommandID = 18
        m_strTableName = "Configuration"

        enable_send_to = True
    End Sub

    Public ReadOnly Property Levels As Byte
        Get
            Return m_structConfig.levels
        End Get
    End Property


    Public ReadOnly Property TunnelsLevel As Byte
        Get
            Return m_structConfig.tunnel_level
        End Get
    End Property

    Public ReadOnly Property ConfigTempUnit As TempUnits
        Get
            ' Zero means Celsius; any other byte, not just 1, gives Fahrenheit.
            If m_structConfig.measure = 0 Then
                Return TempUnits.Celsius
            Else
                Return TempUnits.Fahrenheit
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the raw byte as a TempUnits value with no mapping applied.
    ''' </summary>
    Public ReadOnly Property FeedMethod As TempUnits
        Get
            Return m_structConfig.feed_method
        End Get
    End Property

    Public ReadOnly Property Measure As TempUnits
        Get
            Return m_structConfig.measure
        End Get
    End Property

    Public ReadOnly Property EmptyHouse As Byte
        Get
            Return m_structConfig.empty_house
        End Get
    End Property

    Public Overrides Property LengthUnit As LengthUnits
        Get
            ' Tables up to version 3 carry no length unit, so meters is reported; later versions
            ' cast the stored byte straight to LengthUnits.
            Select Case Table_Version
                Case 0 To 3
                    Return LengthUnits.meters
                Case Else
                    Return CType(CInt(m_structConfig.Length_Unit), LengthUnits)
            End Select
        End Get
        Set(value As LengthUnits)
            ' Writes only the inherited length_unit field; m_structConfig.Length_Unit, which the
            ' getter reads for version 4 and up, is left as is, and CopyDataVer4 overwrites
            ' length_unit on its next run.
            length_unit = value
        End Set
    End Property

    'member to hold the table configuration and preferences.
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        ' The record class is chosen after base initialization; versions other than 2 to 5 assign
        ' no record here.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        If Table_Version = 2 Then
            m_structConfig = New ConfigData
        ElseIf Table_Version = 3 Then
            m_structConfig = New ConfigForVersion3
        ElseIf Table_Version = 4 Or Table_Version = 5 Then
            m_structConfig = New ConfigForVersion4
        End If
    End Sub

    ''' <summary>
    ''' Typed as Object so one field can hold any of the three record classes; each member access on
    ''' it is resolved at run time.
    ''' </summary>
    Protected m_structConfig As Object

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' k is the running buffer position, starting at 1; it goes to every converter call and
        ' ByRef into CopyDataVer3 and CopyDataVer4, so the call order below is the buffer layout.
        ' Reading and writing share this one sequence, so moving any line changes the layout in
        ' both directions.
        Dim k As Integer = 1

        ElementConverter(conv_buf, m_structConfig.measure, data_direction, k, IsBigEndian)
        ' The second slot holds speed in version 2 and the two analog_out bytes from version 3 on.
        If Table_Version = 2 Then
            ElementConverter(conv_buf, m_structConfig.speed, data_direction, k, IsBigEndian)
        ElseIf Table_Version >= 3 Then
            CopyDataVer3(data_direction, k)
        End If
        ElementConverter(conv_buf, m_structConfig.auto_reduction, data_direction, k, IsBigEndian)

        ElementConverter(conv_buf, m_structConfig.feed_method, data_direction, k, IsBigEndian)


        ElementConverter(conv_buf, m_structConfig.tunnel_level, data_direction, k, IsBigEndian)
        ElementConverter(conv_buf, m_structConfig.levels, data_direction, k, IsBigEndian)
        ElementConverter(conv_buf, m_structConfig.zones, data_direction, k, IsBigEndian)
        ' From version 4, empty_house moves here, followed by the two unit bytes, ahead of the
        ' arrays; versions 2 and 3 put it last. Version 4 layout: measure, analog_out x2,
        ' auto_reduction, feed_method, tunnel_level, levels, zones, empty_house, Length_Unit,
        ' Capacity_unit, open x5, close x5.
        If Table_Version >= 4 Then
            ElementConverter(conv_buf, m_structConfig.empty_house, data_direction, k, IsBigEndian)
        End If
        If Table_Version >= 4 Then
            CopyDataVer4(data_direction, k)
        End If

        ' All five open values come before all five close values in the buffer, whereas the grid
        ' interleaves them.
        For j As Integer = 0 To m_structConfig.open.Length - 1
            ElementConverter(conv_buf, m_structConfig.open(j), data_direction, k, IsBigEndian)
        Next


        For j As Integer = 0 To m_structConfig.close.Length - 1
            ElementConverter(conv_buf, m_structConfig.close(j), data_direction, k, IsBigEndian)
        Next

        If Table_Version < 4 Then
            ElementConverter(conv_buf, m_structConfig.empty_house, data_direction, k, IsBigEndian)
        End If
    End Sub

    Private Sub CopyDataVer3(ByVal data_direction As DataDirection, ByRef index As Integer)

        ' Two iterations for the two-element analog_out; ConfigData has no analog_out, so this
        ' needs a version 3 or later record.
        For j As Integer = 0 To m_structConfig.analog_out.Length - 1
            ElementConverter(conv_buf, m_structConfig.analog_out(j), data_direction, index, IsBigEndian)
        Next
    End Sub


    Private Sub CopyDataVer4(ByVal data_direction As DataDirection, ByRef index As Integer)
        ElementConverter(conv_buf, m_structConfig.Length_Unit, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structConfig.Capacity_unit, data_direction, index, IsBigEndian)
        ' Runs after the converters so the inherited unit fields mirror what was just read or
        ' written.
        Me.length_unit = m_structConfig.Length_Unit
        Me.capacity_unit = m_structConfig.Capacity_unit
    End Sub
    'Configuration - Number of rows and columns
    Public Overrides Sub SetRowsAndColsNum()
        ' Row counts follow the grid writers: 17 rows for version 2, 18 once analog_out replaces
        ' speed with two rows, 20 when the unit rows are added. Example: version 4 on HET_Ver2_5
        ' gives 17 + 1 = 18; version 5 on any other type gives 17 + 1 + 2 = 20.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 17

        If Table_Version >= 3 Then
            m_intTableTotalRows += 1
        End If
        ' The same ACType test decides whether UpdateDataGridVer4 and UpdateStructVer4 touch rows
        ' 18 and 19.
        If ACType <> AC2000Type.HET_Ver2_5 And Table_Version >= 4 Then
            m_intTableTotalRows += 2
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)
        ' Versions outside 2 to 5 leave the grid untouched.
        If Table_Version = 2 Then
            UpdateDataGridVer2(dg_table)
        ElseIf Table_Version = 3 Then
            UpdateDataGridVer3(dg_table, m_intTableTotalRows)
        ElseIf Table_Version = 4 Or Table_Version = 5 Then
            UpdateDataGridVer4(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Grid order differs from buffer order: rows 0 to 6 hold single settings, then open(i) goes to
    ''' row 7 + 2i and close(i) to row 8 + 2i, so each pair sits side by side. feed_method has no
    ''' row.
    ''' </summary>
    Public Overridable Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)

        'Configuration
        'Update empty_house Spec: Line 1
        dg_table.Item(0, 1) = m_structConfig.empty_house
        'Update measure Spec: Line 2
        dg_table.Item(1, 1) = m_structConfig.measure
        'Update levels Spec: Line 3
        dg_table.Item(2, 1) = m_structConfig.levels
        'Update speed Spec: Line 4
        dg_table.Item(3, 1) = m_structConfig.speed
        'Update tunnel_level Spec: Line 5

        dg_table.Item(4, 1) = m_structConfig.tunnel_level
        'Update zones Spec: Line 6

        dg_table.Item(5, 1) = m_structConfig.zones

        'Update auto_reduction Spec: Line 7

        dg_table.Item(6, 1) = m_structConfig.auto_reduction


        'Update open Spec: Line 8

        dg_table.Item(7, 1) = m_structConfig.open(0)


        'Update close Spec: Line 9

        dg_table.Item(8, 1) = m_structConfig.close(0)


        'Update open Spec: Line 10

        dg_table.Item(9, 1) = m_structConfig.open(1)


        'Update close Spec: Line 11

        dg_table.Item(10, 1) = m_structConfig.close(1)


        'Update open Spec: Line 12

        dg_table.Item(11, 1) = m_structConfig.open(2)


        'Update close Spec: Line 13

        dg_table.Item(12, 1) = m_structConfig.close(2)


        'Update open Spec: Line 14

        dg_table.Item(13, 1) = m_structConfig.open(3)


        'Update close Spec: Line 15

        dg_table.Item(14, 1) = m_structConfig.close(3)


        'Update open Spec: Line 16

        dg_table.Item(15, 1) = m_structConfig.open(4)


        'Update close Spec: Line 17

        dg_table.Item(16, 1) = m_structConfig.close(4)

        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Same as version 2 from row 3 on, shifted down one: analog_out takes rows 3 and 4, open(i)
    ''' lands on 8 + 2i and close(i) on 9 + 2i, ending at row 17, the last of 18 rows.
    ''' </summary>
    Public Overridable Sub UpdateDataGridVer3(ByRef dg_table As datagridTable, ByVal NumberOfRows As Integer)
        'Configuration
        'Update empty_house Spec: Line 1
        dg_table.Item(0, 1) = m_structConfig.empty_house
        'Update measure Spec: Line 2
        dg_table.Item(1, 1) = m_structConfig.measure
        'Update levels Spec: Line 3
        dg_table.Item(2, 1) = m_structConfig.levels
        'Update analog_out Spec: Line 4
        dg_table.Item(3, 1) = m_structConfig.analog_out(0)
        'Update analog_out Spec: Line 5
        dg_table.Item(4, 1) = m_structConfig.analog_out(1)
        'Update tunnel_level Spec: Line 5

        dg_table.Item(5, 1) = m_structConfig.tunnel_level
        'Update zones Spec: Line 6

        dg_table.Item(6, 1) = m_structConfig.zones

        'Update auto_reduction Spec: Line 7

        dg_table.Item(7, 1) = m_structConfig.auto_reduction


        'Update open Spec: Line 8

        dg_table.Item(8, 1) = m_structConfig.open(0)


        'Update close Spec: Line 9

        dg_table.Item(9, 1) = m_structConfig.close(0)


        'Update open Spec: Line 10

        dg_table.Item(10, 1) = m_structConfig.open(1)


        'Update close Spec: Line 11

        dg_table.Item(11, 1) = m_structConfig.close(1)


        'Update open Spec: Line 12

        dg_table.Item(12, 1) = m_structConfig.open(2)


        'Update close Spec: Line 13

        dg_table.Item(13, 1) = m_structConfig.close(2)


        'Update open Spec: Line 14

        dg_table.Item(14, 1) = m_structConfig.open(3)


        'Update close Spec: Line 15

        dg_table.Item(15, 1) = m_structConfig.close(3)


        'Update open Spec: Line 16

        dg_table.Item(16, 1) = m_structConfig.open(4)


        'Update close Spec: Line 17

        dg_table.Item(17, 1) = m_structConfig.close(4)

        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Rows 0 to 17 come from UpdateDataGridVer3; rows 18 and 19 are written only when ACType is
    ''' not HET_Ver2_5, the same case in which SetRowsAndColsNum created them.
    ''' </summary>
    Public Overridable Sub UpdateDataGridVer4(ByRef dg_table As datagridTable)
        UpdateDataGridVer3(dg_table, m_intTableTotalRows - 2)


        If ACType <> AC2000Type.HET_Ver2_5 Then
            UpdateDataGridVer3(dg_table, m_intTableTotalRows - 2)
            dg_table.Item(18, 1) = m_structConfig.Length_Unit
            dg_table.Item(19, 1) = m_structConfig.Capacity_unit
        Else
            UpdateDataGridVer3(dg_table, m_intTableTotalRows)
        End If

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Reads back the same row positions the matching UpdateDataGrid method wrote, for the same
        ' versions.
        If Table_Version = 2 Then
            UpdateStructVer2(dg_table)
        ElseIf Table_Version = 3 Then
            UpdateStructVer3(dg_table)
        ElseIf Table_Version = 4 Or Table_Version = 5 Then
            UpdateStructVer4(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' empty_house accepts the text Yes or No as well as a number; every other cell goes through
    ''' CByte or CShort, which throw if the text is not numeric or out of range, such as 300 for a
    ''' Byte field. feed_method has no row and keeps its value from CopyData.
    ''' </summary>
    Private Sub UpdateStructVer2(ByVal dg_table As datagridTable)
        'Configuration
        'Update empty_house Spec: Line 1
        If (dg_table.Item(0, 1).ToString = "Yes") Then
            m_structConfig.empty_house = CByte("1")
        ElseIf (dg_table.Item(0, 1).ToString = "No") Then
            m_structConfig.empty_house = CByte("0")
        Else
            m_structConfig.empty_house = CByte(dg_table.Item(0, 1))
        End If

        'Update measure Spec: Line 2
        m_structConfig.measure = CByte(dg_table.Item(1, 1))
        'Update levels Spec: Line 3
        m_structConfig.levels = CByte(dg_table.Item(2, 1))
        'Update speed Spec: Line 4
        m_structConfig.speed = CByte(dg_table.Item(3, 1))
        'Update tunnel_level Spec: Line 5
        m_structConfig.tunnel_level = CByte(dg_table.Item(4, 1))
        'Update zones Spec: Line 6
        m_structConfig.zones = CByte(dg_table.Item(5, 1))

        'Update auto_reduction Spec: Line 7
        m_structConfig.auto_reduction = CByte(dg_table.Item(6, 1))


        'Update open Spec: line 8
        Dim j As Integer = 7
        ' j steps 7, 9, 11, 13, 15 for open and 8, 10, 12, 14, 16 for close, matching
        ' UpdateDataGridVer2.
        For i As Integer = 0 To m_structConfig.open.Length - 1
            m_structConfig.open(i) = CShort(dg_table.Item(j, 1))
            j += 2
        Next

        j = 8
        For i As Integer = 0 To m_structConfig.close.Length - 1
            m_structConfig.close(i) = CShort(dg_table.Item(j, 1))
            j += 2
        Next
    End Sub


    ''' <summary>
    ''' Unlike version 2, empty_house goes through CByte alone, so Yes or No text throws here; speed
    ''' and feed_method are not read and keep their previous values.
    ''' </summary>
    Public Overridable Sub UpdateStructVer3(ByVal dg_table As datagridTable)
        'Configuration
        'Update empty_house Spec: Line 1
        m_structConfig.empty_house = CByte(dg_table.Item(0, 1))
        'Update measure Spec: Line 2
        m_structConfig.measure = CByte(dg_table.Item(1, 1))
        'Update levels Spec: Line 3
        m_structConfig.levels = CByte(dg_table.Item(2, 1))
        'Update analog_out Spec: Line 4
        m_structConfig.analog_out(0) = CByte(dg_table.Item(3, 1))
        'Update analog_out Spec: Line 5
        m_structConfig.analog_out(1) = CByte(dg_table.Item(4, 1))
        'Update tunnel_level Spec: Line 6
        m_structConfig.tunnel_level = CByte(dg_table.Item(5, 1))
        'Update zones Spec: Line 6
        m_structConfig.zones = CByte(dg_table.Item(6, 1))

        'Update auto_reduction Spec: Line 7
        m_structConfig.auto_reduction = CByte(dg_table.Item(7, 1))


        'Update open Spec: line 8
        Dim j As Integer = 8
        ' Open rows are 8, 10, 12, 14, 16 and close rows 9, 11, 13, 15, 17, one below the version
        ' 2 positions.
        For i As Integer = 0 To m_structConfig.open.Length - 1
            m_structConfig.open(i) = CShort(dg_table.Item(j, 1))
            j += 2
        Next

        j = 9
        For i As Integer = 0 To m_structConfig.close.Length - 1
            m_structConfig.close(i) = CShort(dg_table.Item(j, 1))
            j += 2
        Next
    End Sub


    Public Overridable Sub UpdateStructVer4(ByVal dg_table As datagridTable)
        ' Shared rows are read first; on HET_Ver2_5 the unit bytes have no grid rows, so they keep
        ' the values last loaded by CopyData.
        UpdateStructVer3(dg_table)
        If ACType <> AC2000Type.HET_Ver2_5 Then
            m_structConfig.Length_Unit = CByte(dg_table.Item(18, 1))
            m_structConfig.Capacity_unit = CByte(dg_table.Item(19, 1))
        End If
    End Sub
End Class
