' Holds the THI settings for command 99 in one of two layouts, chosen by m_intMemoryVersion. Below
' 33 the struct has one maximum offset; from 33 up it has separate offsets above and below the
' reference. InitializeTable sizes the record from the struct that applies, CopyData moves that
' struct's fields through conv_buf, InsertDataToTableRows lists them as named grid rows in
' thermal-only vent mode, and UpdateStructFromDataTable reads them back by name through the
' properties. Temperature offsets are shown through DiffToView and stored through DiffToTransmit,
' while Rh_Set passes through unchanged.
Imports DalnoMex

''' <summary>
'''   Class for the Sys_THI table
'''   Command_ID = 99
'''  TableType = 2
'''   Table Size. 6 Bytes
'''   Insert from document "Lead Controller".pdf, page 26
'''   Minimum version = 2.1
''' </summary>
''' <remarks></remarks>
Public Class Sys_THI
    Inherits cPlatinumProTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 99
    End Sub

    'Table Size. 6 Bytes
    'Insert from document "Lead Controller".pdf, page 26

    ''' <summary>
    ''' Version 1
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure Sys_THI_Struct
        ''' <summary>
        ''' Used below memory version 33; CopyData transfers TargetTempOffset, MaxTempOffset, then
        ''' Rh_Set.
        ''' </summary>
        Dim TargetTempOffset As Single
        Dim MaxTempOffset As Single
        Dim Rh_Set As Byte
    End Structure


    ''' <summary>
    ''' Version 2
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure Sys_THI_Struct_Ver33
        ''' <summary>
        ''' Used from memory version 33 on, with the single maximum offset split into values above
        ''' and below the reference.
        ''' </summary>
        Dim TargetTempOffset As Single
        Dim maxTempOffsetAboveRef As Single
        Dim maxTempOffsetBelowRef As Single
        Dim Rh_Set As Byte
    End Structure

    ''' <summary>
    ''' InitializeTable, CopyData, InsertDataToTableRows and UpdateStructFromDataTable each work on
    ''' just one of these, chosen by the m_intMemoryVersion &gt;= 33 test.
    ''' </summary>
    Private m_structTHI As Sys_THI_Struct
    Private m_structTHI_Ver33 As Sys_THI_Struct_Ver33

    ''' <summary>
    ''' These three properties wrap the pre-33 struct, and UpdateStructFromDataTable writes through
    ''' them when the version is below 33.
    ''' </summary>
    Public Property Thi_TargetTempOffset() As Single
        Get
            Return m_structTHI.TargetTempOffset
        End Get
        Set(ByVal value As Single)
            m_structTHI.TargetTempOffset = value
        End Set
    End Property

    Public Property Max_TempOffset() As Single
        Get
            Return m_structTHI.MaxTempOffset
        End Get
        Set(ByVal value As Single)
            m_structTHI.MaxTempOffset = value
        End Set
    End Property

    Public Property Thi_RhSet() As Byte
        Get
            Return m_structTHI.Rh_Set
        End Get
        Set(ByVal value As Byte)
            m_structTHI.Rh_Set = value
        End Set
    End Property
#Region "Version 2"
    ''' <summary>
    ''' The version 33 properties, written by UpdateStructFromDataTable when m_intMemoryVersion is
    ''' 33 or more.
    ''' </summary>
    Public Property Thi_TargetTempOffset_Ver33() As Single
        Get
            Return m_structTHI_Ver33.TargetTempOffset
        End Get
        Set(ByVal value As Single)
            m_structTHI_Ver33.TargetTempOffset = value
        End Set
    End Property

    Public Property MaxTempOffsetAboveRef_Ver33() As Single
        Get
            Return m_structTHI_Ver33.maxTempOffsetAboveRef
        End Get
        Set(ByVal value As Single)
            m_structTHI_Ver33.maxTempOffsetAboveRef = value
        End Set
    End Property
    Public Property MaxTempOffsetBelowRef_Ver33() As Single
        Get
            Return m_structTHI_Ver33.maxTempOffsetBelowRef
        End Get
        Set(ByVal value As Single)
            m_structTHI_Ver33.maxTempOffsetBelowRef = value
        End Set
    End Property

    Public Property Thi_RhSet_Ver33() As Byte
        Get
            Return m_structTHI_Ver33.Rh_Set
        End Get
        Set(ByVal value As Byte)
            m_structTHI_Ver33.Rh_Set = value
        End Set
    End Property
#End Region
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base initialisation runs before the version test below.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If m_intMemoryVersion >= 33 Then
            m_structTHI_Ver33 = New Sys_THI_Struct_Ver33
            ' The record size comes from Utilities.sizeof of the chosen struct, so it differs
            ' between the two layouts, and the total table data size is set equal to one record.
            m_intRecordSize = Utilities.sizeof(m_structTHI_Ver33)
        Else
            m_structTHI = New Sys_THI_Struct
            m_intRecordSize = Utilities.sizeof(m_structTHI)
        End If
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim ptr = 1
        Try
            ' This uses the same version boundary as InitializeTable, so the fields copied belong
            ' to the struct that was sized there.
            If m_intMemoryVersion >= 33 Then
                Utilities.ElementConverterA(conv_buf, m_structTHI_Ver33.TargetTempOffset, data_direction, ptr)
                Utilities.ElementConverterA(conv_buf, m_structTHI_Ver33.maxTempOffsetAboveRef, data_direction, ptr)
                Utilities.ElementConverterA(conv_buf, m_structTHI_Ver33.maxTempOffsetBelowRef, data_direction, ptr)
                ' Rh_Set is last in both layouts, after the Single offsets.
                Utilities.ElementConverterA(conv_buf, m_structTHI_Ver33.Rh_Set, data_direction, ptr)
            Else
                Utilities.ElementConverterA(conv_buf, m_structTHI.TargetTempOffset, data_direction, ptr)
                Utilities.ElementConverterA(conv_buf, m_structTHI.MaxTempOffset, data_direction, ptr)
                Utilities.ElementConverterA(conv_buf, m_structTHI.Rh_Set, data_direction, ptr)
            End If
        Catch ex As Exception
            ' Any conversion failure is replaced by a new exception that names this method.
            Throw New Exception("In Sys_THI CopyData")
        End Try
    End Sub

    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, _
                                               ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)
        Dim m_dg_table As datagridTable = dg_table
        ' Rows are added only in ThermalOnly vent mode; in any other mode nothing is appended and
        ' row_num keeps its value.
        If MyBase.VentMode = VentModeCodes.ThermalOnly Then
            If m_intMemoryVersion >= 33 Then
                ' The rows go in this order: RH set, target offset, then the offsets. Because
                ' UpdateStructFromDataTable looks values up by name, it does not depend on this
                ' order.
                dg_table.AddRow()
                m_dg_table(row_num, GridColName.ParameterName) = "SysPar_THI_RH_Set"
                m_dg_table(Utilities.increase(row_num), GridColName.ParameterValue) = m_structTHI_Ver33.Rh_Set

                dg_table.AddRow()
                m_dg_table(row_num, GridColName.ParameterName) = "SysPar_THI_TargetTempOffset"
                m_dg_table(Utilities.increase(row_num), GridColName.ParameterValue) = DiffToView(m_structTHI_Ver33.TargetTempOffset)

                dg_table.AddRow()
                m_dg_table(row_num, GridColName.ParameterName) = "SysPar_THI_MaxTempOffsetAboveRef"
                m_dg_table(Utilities.increase(row_num), GridColName.ParameterValue) = DiffToView(m_structTHI_Ver33.maxTempOffsetAboveRef)

                dg_table.AddRow()
                m_dg_table(row_num, GridColName.ParameterName) = "SysPar_THI_MaxTempOffsetBelowRef"
                m_dg_table(Utilities.increase(row_num), GridColName.ParameterValue) = DiffToView(m_structTHI_Ver33.maxTempOffsetBelowRef)
            Else
                ' Below version 33 there is one MaxTempOffset row instead of the separate above
                ' and below rows.
                dg_table.AddRow()
                m_dg_table(row_num, GridColName.ParameterName) = "SysPar_THI_RH_Set"
                m_dg_table(Utilities.increase(row_num), GridColName.ParameterValue) = m_structTHI.Rh_Set

                dg_table.AddRow()
                m_dg_table(row_num, GridColName.ParameterName) = "SysPar_THI_TargetTempOffset"
                m_dg_table(Utilities.increase(row_num), GridColName.ParameterValue) = DiffToView(m_structTHI.TargetTempOffset)

                dg_table.AddRow()
                m_dg_table(row_num, GridColName.ParameterName) = "SysPar_THI_MaxTempOffset"
                m_dg_table(Utilities.increase(row_num), GridColName.ParameterValue) = DiffToView(m_structTHI.MaxTempOffset)
            End If
        End If
    End Sub

    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        If m_intMemoryVersion >= 33 Then
            ' Rh_Set is assigned without DiffToTransmit, as in the row insertion, and the implicit
            ' Byte conversion overflows for values outside 0 to 255.
            Thi_RhSet_Ver33 = Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_RH_Set")
            ' Each offset goes through CSng and then DiffToTransmit, which reverses the DiffToView
            ' applied when its row was inserted.
            Thi_TargetTempOffset_Ver33 = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_TargetTempOffset")))
            MaxTempOffsetAboveRef_Ver33 = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_MaxTempOffsetAboveRef")))
            MaxTempOffsetBelowRef_Ver33 = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_MaxTempOffsetBelowRef")))
        Else
            ' The pre-33 branch reads the single "SysPar_THI_MaxTempOffset" name, which matches
            ' the rows inserted for that layout.
            Thi_RhSet = Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_RH_Set")
            Thi_TargetTempOffset = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_TargetTempOffset")))
            Max_TempOffset = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_THI_MaxTempOffset")))
        End If
    End Sub

End Class
