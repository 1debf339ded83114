' Holds a floor heater parameter record in one of two structure layouts, chosen by Table_Version.
' It moves the record between a byte buffer, a grid and typed properties. InitializeTable creates
' the structure for the version and sizes the record from it, so it must run before CopyData or
' any property touches the fields. CopyData sends each version to its own converter, which passes
' every field through ElementConverterA in declaration order. InsertDataToTableRows and
' UpdateStructFromDataTable pick fields by m_enumHeatMode rather than by version, and pair grid
' rows with fields by their row names.
Imports System.Runtime.InteropServices
Imports DalnoMex

Public Class Sys_FloorHeater
    Inherits cPlatinumProTable

#Region " Declarations"

    ''' <summary>
    ''' Version 1 layout; CopyDataVer1 converts these fields in this same order.
    ''' </summary>
    Private Structure Sys_FloorHeaters_Struct
        Dim Low_Output_Temp_Diff As Single
        Dim High_Output_Temp_Diff As Single
        Dim Response_Time As Short
        Dim Mode As Byte
    End Structure

    ''' <summary>
    ''' Version 2 layout, with two extra diffs in place of Mode and the response time moved to the
    ''' end.
    ''' </summary>
    Private Structure Sys_FloorHeaters_Struct_Ver2
        Dim Low_Output_Temp_Diff As Single
        Dim High_Output_Temp_Diff As Single
        Dim Diff_Above_Heat As Single
        Dim Diff_Below_Heat As Single
        Dim ResponseTime As Short
    End Structure
#End Region

#Region " Properties"


    ' Ver 1 & 2
    Public Property LowOutputTemperatureDiff As Single
        Get
            Return m_structFloorHeater.Low_Output_Temp_Diff
        End Get
        Set(value As Single)
            m_structFloorHeater.Low_Output_Temp_Diff = value
        End Set
    End Property

    Public Property HighOutputTemperatureDiff As Single
        Get
            Return m_structFloorHeater.High_Output_Temp_Diff
        End Get
        Set(value As Single)
            m_structFloorHeater.High_Output_Temp_Diff = value
        End Set
    End Property

    ''' <summary>
    ''' Version 1 keeps the value in Response_Time, while every other version, including 2, uses
    ''' ResponseTime, so both get and set route by Table_Version.
    ''' </summary>
    Public Property ResponseTime As Short
        Get
            If Table_Version = 1 Then Return m_structFloorHeater.Response_Time
            Return m_structFloorHeater.ResponseTime
        End Get
        Set(value As Short)
            If Table_Version = 1 Then
                m_structFloorHeater.Response_Time = value
            Else
                m_structFloorHeater.ResponseTime = value
            End If
        End Set
    End Property

    ' Ver1 Only 
    Public Property Mode As Byte
        Get
            Return m_structFloorHeater.Mode
        End Get
        Set(value As Byte)
            m_structFloorHeater.Mode = value
        End Set
    End Property

    ' Ver2 Only 
    Public Property DiffAboveHeat As Single
        Get
            Return m_structFloorHeater.Diff_Above_Heat
        End Get
        Set(value As Single)
            m_structFloorHeater.Diff_Above_Heat = value
        End Set
    End Property

    Public Property DiffBelowHeat As Single
        Get
            Return m_structFloorHeater.Diff_Below_Heat
        End Get
        Set(value As Single)
            m_structFloorHeater.Diff_Below_Heat = value
        End Set
    End Property

    ''' <summary>
    ''' Declared without a type, so it is Object: it holds whichever structure InitializeTable
    ''' created, and every member access on it is late bound and resolved at run time against that
    ''' structure's fields.
    ''' </summary>
    Dim m_structFloorHeater
#End Region


#Region " Grid View Functions"
    Sub New()
        m_intTableCommandID = 236
        enable_send_to = True
    End Sub



    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Table_Version is read only after the base initialization; a version other than 1 or 2
        ' creates no structure and leaves the field Nothing.
        Select Case Table_Version
            Case 1
                m_structFloorHeater = New Sys_FloorHeaters_Struct
            Case 2
                m_structFloorHeater = New Sys_FloorHeaters_Struct_Ver2
        End Select

        ' The table holds a single record, so the total data size equals one record's size.
        m_intRecordSize = Utilities.sizeof((m_structFloorHeater))
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Versions other than 1 and 2 copy nothing.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)

        End Select
    End Sub

    Sub CopyDataVer1(ByVal data_direction As DataDirection)

        ' RecordIndex is shared by every ElementConverterA call, and the fields follow
        ' Sys_FloorHeaters_Struct order, so keep this sequence in step with the structure.
        Dim RecordIndex As Integer = 1

        Try
            ElementConverterA(conv_buf, m_structFloorHeater.Low_Output_Temp_Diff, data_direction, RecordIndex)
            ElementConverterA(conv_buf, m_structFloorHeater.High_Output_Temp_Diff, data_direction, RecordIndex)
            ElementConverterA(conv_buf, m_structFloorHeater.Response_Time, data_direction, RecordIndex)
            ElementConverterA(conv_buf, m_structFloorHeater.Mode, data_direction, RecordIndex)
        Catch ex As Exception
            ' Any converter failure surfaces as this fixed-message exception, and the original
            ' exception is not attached to it.
            Throw New Exception("In Sys_VariabletFloorHeater CopyData")
        End Try

    End Sub

    Sub CopyDataVer2(ByVal data_direction As DataDirection)

        ' Same pattern for version 2: no Mode, and ResponseTime comes last as in
        ' Sys_FloorHeaters_Struct_Ver2.
        Dim RecordIndex As Integer = 1

        Try
            ElementConverterA(conv_buf, m_structFloorHeater.Low_Output_Temp_Diff, data_direction, RecordIndex)
            ElementConverterA(conv_buf, m_structFloorHeater.High_Output_Temp_Diff, data_direction, RecordIndex)
            ElementConverterA(conv_buf, m_structFloorHeater.Diff_Above_Heat, data_direction, RecordIndex)
            ElementConverterA(conv_buf, m_structFloorHeater.Diff_Below_Heat, data_direction, RecordIndex)
            ElementConverterA(conv_buf, m_structFloorHeater.ResponseTime, data_direction, RecordIndex)
        Catch ex As Exception
            Throw New Exception("In Sys_VariabletFloorHeater CopyData")
        End Try


    End Sub

    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

        With dg_table


            ' Hot water mode lists three rows taken from the version 2 fields, reusing the
            ' Low/High labels for Diff_Above_Heat and Diff_Below_Heat; every other mode lists only
            ' two rows from the Low/High fields.
            If m_enumHeatMode = VarHeatMode.HotWater Then
                dg_table.AddRow()

                .Item(row_num, 0) = "SysPar_VarHeat_Floor_LowOutputTemperatureDiff"
                ' Diffs are shown through DiffToView and read back through DiffToTransmit in
                ' UpdateStructFromDataTable, so the two conversions must stay paired.
                .Item(utilities.increase(row_num), 1) = DiffToView(m_structFloorHeater.Diff_Above_Heat)

                dg_table.AddRow()

                .Item(row_num, 0) = "SysPar_VarHeat_Floor_HighOutputTemperatureDiff"
                .Item(utilities.increase(row_num), 1) = DiffToView(m_structFloorHeater.Diff_Below_Heat)

                dg_table.AddRow()

                .Item(row_num, 0) = "SysPar_VarFloorHeat_ResponseTime"
                .Item(utilities.increase(row_num), 1) = m_structFloorHeater.ResponseTime

            Else
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VarHeat_Floor_LowOutputTemperatureDiff"
                .Item(utilities.increase(row_num), 1) = DiffToView(m_structFloorHeater.Low_Output_Temp_Diff)

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VarHeat_Floor_HighOutputTemperatureDiff"
                .Item(utilities.increase(row_num), 1) = DiffToView(m_structFloorHeater.High_Output_Temp_Diff)
            End If


        End With
    End Sub

    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)

        ' Indirect and direct heat save to the Low/High fields. Every other mode writes the two
        ' labelled rows into Diff_Above_Heat and Diff_Below_Heat and also reads the response time
        ' row, which InsertDataToTableRows adds only in hot water mode.
        If m_enumHeatMode = VarHeatMode.IndirectHeat Or m_enumHeatMode = VarHeatMode.DirectHeat Then
            m_structFloorHeater.Low_Output_Temp_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "SysPar_VarHeat_Floor_LowOutputTemperatureDiff", 0, 0, Nothing))
            m_structFloorHeater.High_Output_Temp_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "SysPar_VarHeat_Floor_HighOutputTemperatureDiff", 0, 0, Nothing))
        Else
            m_structFloorHeater.Diff_Above_Heat = DiffToTransmit(GetValueFromGridByName(dg_table, "SysPar_VarHeat_Floor_LowOutputTemperatureDiff", 0, 0, Nothing))
            m_structFloorHeater.Diff_Below_Heat = DiffToTransmit(GetValueFromGridByName(dg_table, "SysPar_VarHeat_Floor_HighOutputTemperatureDiff", 0, 0, Nothing))
            ' CShort rounds to the nearest whole number and throws OverflowException outside the
            ' Short range of the field.
            m_structFloorHeater.ResponseTime = CShort(GetValueFromGridByName(dg_table, "SysPar_VarFloorHeat_ResponseTime", 0, 0, Nothing))
        End If


    End Sub
#End Region ' Grid view functions


End Class
