' Holds one irrigation process record: the water line plus up to eight fertilizer channels and a
' hundred valve entries. The record is read from and written to the flat buffer conv_buf, and
' shown as a grid of text. InitializeTable sizes the record from the structure. CopyData moves
' every field between conv_buf and the structure in one fixed order, in whichever direction
' data_direction gives. SetRowsAndColsNum and ConvertDataFromStructureToDataTable read
' fertilizer_quantity and the arrays, so they are meaningful only after CopyData has filled the
' structure.
Imports DalnoMex
Imports SolnoLio
Public Class HK_IrrigationProcess
    Inherits cIrrigationTable

	Protected Const FERT_PRP_QTY As Byte = 0
	Protected Const FERT_PRP_TIME As Byte = 1
	Protected Const FERT_TIME As Byte = 2
	Protected Const FERT_QNTY As Byte = 3
	''' <summary>
	''' Used as an inclusive loop bound in CopyData, so 0 To 99 covers all 100 valve entries
	''' declared by VBFixedArray(99).
	''' </summary>
	Protected Const MAX_VALVE_GROUP_NUM As Byte = 99
	''' <summary>
	''' Inclusive upper index for every per-channel array: 0 To 7 gives eight elements, matching
	''' VBFixedArray(7).
	''' </summary>
	Protected Const QTY_FERTILIZER As Byte = 7

	''' <summary>
	''' The single record this table holds; its arrays exist only because the constructor calls
	''' New(0).
	''' </summary>
	Private m_struct_Irrigation_Process As struct_Irrigation_Process

	Sub New()
		m_intTableCommandID = 58
		' A VB structure cannot declare a parameterless constructor, so the dummy argument is what
		' runs the ReDim calls; without it the arrays stay Nothing and CopyData fails on the first
		' indexed element.
		m_struct_Irrigation_Process = New struct_Irrigation_Process(0)
		m_enumTableVersion = 1
	End Sub
	''' <summary>
	''' Field order here matches the order of CopyData calls, which is what actually sets the buffer
	''' layout.
	''' </summary>
	Private Structure struct_Irrigation_Process
		Dim irrigation_status As Byte
		Dim fertilizer_quantity As Byte
		Dim active_sequence As Byte
		Dim water_op As Byte
		Dim water_mode As Byte
		Dim dry_cont_seq As Byte
		Dim rad_sam_seq As Byte
		Dim manual_seq As Byte
		Dim water_prog_qty As Single
		Dim water_prog_time As Single
		Dim water_act_qty As Single
		Dim water_act_time As Single
		Dim water_flow As Single
		''' <summary>
		''' VBFixedArray only describes the size for marshalling and does not allocate; the arrays
		''' are created by the ReDim calls in New.
		''' </summary>
		<VBFixedArray(7)> Dim method() As Byte
		<VBFixedArray(99)> Dim valve() As Byte
		<VBFixedArray(7)> Dim fert_op() As Byte
		<VBFixedArray(7)> Dim fert_set_qty() As Single
		<VBFixedArray(7)> Dim fert_actual_qty() As Single
		<VBFixedArray(7)> Dim fert_set_time() As UInt32
		<VBFixedArray(7)> Dim fert_actual_time() As UInt32
		<VBFixedArray(7)> Dim fert_flow() As Single

		''' <summary>
		''' Dummy is ignored; it only exists to allow a constructor that allocates the arrays.
		''' </summary>
		Sub New(ByVal Dummy As Integer)
			ReDim method(7)
			ReDim valve(99)
			ReDim fert_op(7)
			ReDim fert_set_qty(7)
			ReDim fert_actual_qty(7)
			ReDim fert_set_time(7)
			ReDim fert_actual_time(7)
			ReDim fert_flow(7)
		End Sub
	End Structure

	''' <summary>
	''' Only water_mode = 1 selects time display; any other value makes the grid show quantities.
	''' </summary>
	ReadOnly Property isWaterByTime As Boolean
		Get
			isWaterByTime = m_struct_Irrigation_Process.water_mode = 1
		End Get
	End Property
	''' <summary>
	''' Default property, so instance(i) reads it; index is the zero-based channel, and both by-time
	''' methods count as time-based for display.
	''' </summary>
	Default ReadOnly Property isChannelByTime(index As Integer) As Boolean
		Get
			Dim fert_method As FERT_METHOD = CType(m_struct_Irrigation_Process.method(index), FERT_METHOD)
			isChannelByTime = (fert_method = FERT_METHOD.METHOD_PROG_BY_TIME) Or (fert_method = FERT_METHOD.METHOD_PROG_BY_TIME_VOLUME)
		End Get
	End Property
	ReadOnly Property Irrigation_Status As String
		Get
			' The Byte is implicitly converted to its decimal text, so a status of 3 returns "3".
			Irrigation_Status = m_struct_Irrigation_Process.irrigation_status
		End Get
	End Property
	ReadOnly Property Fertilizer_Quantity As String
		Get
			Fertilizer_Quantity = m_struct_Irrigation_Process.fertilizer_quantity
		End Get
	End Property
	ReadOnly Property Active_Sequence As String
		Get
			Active_Sequence = m_struct_Irrigation_Process.active_sequence
		End Get
	End Property
	ReadOnly Property Method(ByVal index As Integer) As String
		Get
			Method = m_struct_Irrigation_Process.method(index)
		End Get
	End Property
	ReadOnly Property Valve(ByVal index As Integer) As String
		Get
			Valve = m_struct_Irrigation_Process.valve(index)
		End Get
	End Property
	ReadOnly Property Water_Op As Integer
		Get
			Water_Op = m_struct_Irrigation_Process.water_op
		End Get
	End Property
	ReadOnly Property Fert_Op(ByVal index As Integer) As Integer
		Get
			Fert_Op = m_struct_Irrigation_Process.fert_op(index)
		End Get
	End Property
	ReadOnly Property Water_Mode As String
		Get
			Water_Mode = m_struct_Irrigation_Process.water_mode
		End Get
	End Property
	ReadOnly Property Dry_Cont_Sequns As String
		Get
			Dry_Cont_Sequns = m_struct_Irrigation_Process.dry_cont_seq
		End Get
	End Property
	ReadOnly Property Rad_Sam_Seqns As String
		Get
			Rad_Sam_Seqns = m_struct_Irrigation_Process.rad_sam_seq
		End Get
	End Property
	ReadOnly Property Manual_Seqns As String
		Get
			Manual_Seqns = m_struct_Irrigation_Process.manual_seq
		End Get
	End Property
	ReadOnly Property Water_Prog_Qty As String
		Get
			' The programmed quantity is passed through FormattedWaterToView and then FormatNa
			' before display.
			Water_Prog_Qty = FormatNa(FormattedWaterToView(m_struct_Irrigation_Process.water_prog_qty))
		End Get
	End Property
	ReadOnly Property Water_Prog_Time As String
		Get
			' The stored value is in seconds and is rendered by FromSecondsToHHMM.
			Water_Prog_Time = Utilities.FromSecondsToHHMM(m_struct_Irrigation_Process.water_prog_time)
		End Get
	End Property
	ReadOnly Property Water_Act_Qty As String
		Get
			Water_Act_Qty = FormatNa(FormattedWaterToView(m_struct_Irrigation_Process.water_act_qty))
		End Get
	End Property
	ReadOnly Property Water_Act_Time As String
		Get
			Water_Act_Time = Utilities.FromSecondsToHHMM(m_struct_Irrigation_Process.water_act_time)
		End Get
	End Property
	ReadOnly Property Water_Flow As String
		Get
			' FormatNumber with three decimals, so 1234.5 becomes "1,234.500" under an en-US
			' culture.
			Water_Flow = FormatNumber(m_struct_Irrigation_Process.water_flow, 3)
		End Get
	End Property

	ReadOnly Property Fert_Set_Qty(ByVal index As Integer) As String
		Get
			' Channel quantities use two decimals, unlike flows, which use three.
			Fert_Set_Qty = FormatNumber(m_struct_Irrigation_Process.fert_set_qty(index), 2)
		End Get
	End Property
	ReadOnly Property Fert_Actual_Qty(ByVal index As Integer) As String
		Get
			Fert_Actual_Qty = FormatNumber(m_struct_Irrigation_Process.fert_actual_qty(index), 2)

		End Get
	End Property
	ReadOnly Property Fert_Set_Time(ByVal index As Integer) As String
		Get
			Fert_Set_Time = Utilities.FromSecondsToHHMM(m_struct_Irrigation_Process.fert_set_time(index))
		End Get
	End Property
	ReadOnly Property Fert_Actual_Time(ByVal index As Integer) As String
		Get
			Fert_Actual_Time = Utilities.FromSecondsToHHMM(m_struct_Irrigation_Process.fert_actual_time(index))
		End Get
	End Property
	ReadOnly Property Fert_Flow(ByVal index As Integer) As String
		Get
			Fert_Flow = FormatNumber(m_struct_Irrigation_Process.fert_flow(index), 3)
		End Get
	End Property

	Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
		' The record size is the structure size reported by Utilities.sizeof, and the total data
		' size equals one record because the table holds a single record.
		struct_size = Utilities.sizeof(m_struct_Irrigation_Process)
		Me.m_intRecordSize = struct_size
		Me.m_intTotalTableDataSize = CInt(Me.m_intRecordSize)
	End Sub

	Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
		' i is the position in conv_buf, starting at 1, and is shared by every call below; the
		' call sequence defines the byte layout, so reordering or inserting a call shifts every
		' later field.
		Dim i As Integer = 1
		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.irrigation_status, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.fertilizer_quantity, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.active_sequence, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.water_op, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.water_mode, data_direction, i)

		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.dry_cont_seq, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.rad_sam_seq, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.manual_seq, data_direction, i)

		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.water_prog_qty, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.water_prog_time, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.water_act_qty, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.water_act_time, data_direction, i)
		Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.water_flow, data_direction, i)
		' Each per-channel loop runs 0 To 7, always transferring eight elements whatever
		' fertilizer_quantity says.
		For u As Integer = 0 To QTY_FERTILIZER
			Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.method(u), data_direction, i)
		Next
		For j As Integer = 0 To MAX_VALVE_GROUP_NUM
			Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.valve(j), data_direction, i)
		Next
		For h As Integer = 0 To QTY_FERTILIZER
			Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.fert_op(h), data_direction, i)
		Next
		For k As Integer = 0 To QTY_FERTILIZER
			Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.fert_set_qty(k), data_direction, i)
		Next
		For l As Integer = 0 To QTY_FERTILIZER
			Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.fert_actual_qty(l), data_direction, i)
		Next
		For m As Integer = 0 To QTY_FERTILIZER
			Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.fert_set_time(m), data_direction, i)
		Next
		For n As Integer = 0 To QTY_FERTILIZER
			Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.fert_actual_time(n), data_direction, i)
		Next
		For p As Integer = 0 To QTY_FERTILIZER
			Utilities.ElementConverterA(conv_buf, m_struct_Irrigation_Process.fert_flow(p), data_direction, i)
		Next
	End Sub

	Public Overrides Sub SetRowsAndColsNum()
		' Five columns: label, set value, actual value, flow, and on/off state.
		Me.m_intTableTotalColumns = 5
		' One water row plus one row per channel, so a fertilizer_quantity of 3 gives 4 rows.
		Me.m_intTableTotalRows = m_struct_Irrigation_Process.fertilizer_quantity + 1
	End Sub
	Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
		Try
            ' No preparation is done; the method only reports success.
            PrepareMDT = True
		Catch ex As Exception
			Utilities.WriteErrorToFile("HK_IrrigationPrcoess", "PrepareMDT", 0, 0, ex.Message)
			Return False
		End Try
	End Function
	Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
		' Row 0 is always the water line; channel rows start at 1.
		Dim row_index As Integer = 0
		Dim number As Integer
		' Column 0 holds a language key rather than display text.
		dg_table(row_index, 0) = "DeviceGroup_Water"
		If isWaterByTime Then
			dg_table(row_index, 1) = Water_Prog_Time
			dg_table(row_index, 2) = Water_Act_Time
		Else
			dg_table(row_index, 1) = Water_Prog_Qty
			dg_table(row_index, 2) = Water_Act_Qty
		End If
		' Water_Flow is already formatted text before FormatNa receives it.
		dg_table(row_index, 3) = FormatNa(Water_Flow)
		dg_table(row_index, 4) = FormatOnOff(Water_Op)
		' The count round-trips through the String property back to Integer.
		number = CInt(Fertilizer_Quantity)
		row_index = 1
		' Rows 1 to number map to channels 0 to number-1; with number = 2, rows 1 and 2 show
		' channels 0 and 1, labelled LangKey_Channel1 and LangKey_Channel2, and a count of 0
		' leaves only the water row.
		While row_index <= number
			Dim index As Integer = row_index - 1
			dg_table(row_index, 0) = "LangKey_Channel" & row_index.ToString
			' Each channel decides time or quantity display on its own, independently of the water
			' row.
			If isChannelByTime(index) Then
				dg_table(row_index, 1) = Fert_Set_Time(index)
				dg_table(row_index, 2) = Fert_Actual_Time(index)
			Else
				dg_table(row_index, 1) = FormatNa(Fert_Set_Qty(index))
				dg_table(row_index, 2) = FormatNa(Fert_Actual_Qty(index))
			End If
			dg_table(row_index, 3) = FormatNa(Fert_Flow(index))
			' The raw operation value of the channel is turned into on/off text by FormatOnOff.
			dg_table(row_index, 4) = FormatOnOff(Fert_Op(index))
			row_index = row_index + 1
		End While
	End Sub

End Class
