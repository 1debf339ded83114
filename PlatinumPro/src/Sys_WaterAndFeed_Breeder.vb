' Holds one breeder water-and-feed settings record and moves it between a buffer, an editing grid
' and the record itself. CopyData packs or unpacks the record in conv_buf in field order.
' ConvertDataFromStructureToDataTable and InsertDataToTableRows show it as 13 value rows, or 11
' when AdvanceFeed is set. UpdateStruct reads edited grid cells back by name, and GetMinMaxValue
' gives the target-offset row its limits. All of these share the WaterAndFeedBreeder field, so a
' grid edit only reaches the buffer after UpdateStruct runs and CopyData is called.
Imports System.Math
Imports System.Data.SqlClient
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class Sys_WaterAndFeed_Breeder
	Inherits PlatinumPro.cPlatinumProTable
	''' <summary>
	''' Field order here matches the order CopyData walks, so adding or moving a field also changes
	''' the buffer layout.
	''' </summary>
	Structure SetWaterAndFeed_Breeder_Struct
		Dim TargetOffset As Single
		Dim TargetFrom As Int16
		Dim TargetTo As Int16
		Dim LineDown1 As Int16
		Dim LineDown2 As Int16
		Dim LineUp1 As Int16
		Dim LineUp2 As Int16
		Dim WaterCycleOn As UInt16
		Dim WaterCycleOff As UInt16
		Dim FeederCycleOn As UInt16
		Dim FeederCycleOff As UInt16
        Dim AugerCycleOn As UInt16
        Dim AugerCycleOff As UInt16
	End Structure

	Public WaterAndFeedBreeder As SetWaterAndFeed_Breeder_Struct


	''' <summary>
	''' Sets the table's command ID to 238 and hides the grid column header.
	''' </summary>
	Sub New()
		MyBase.New()
		m_intTableCommandID = 238
		_ShowColumnsHeader = False
	End Sub
	
	''' <summary>
	''' Each property reads or writes the shared WaterAndFeedBreeder field directly, so a value set
	''' here is what CopyData and the grid methods see next.
	''' </summary>
	Property TargetOffset As Single
		Get
			Return WaterAndFeedBreeder.TargetOffset
		End Get
		Set (value As Single)
			WaterAndFeedBreeder.TargetOffset = value
		End Set
	End Property
	Property TargetFrom As Int16
		Get
			Return WaterAndFeedBreeder.TargetFrom
		End Get
		Set (value As Int16)
			WaterAndFeedBreeder.TargetFrom = value
		End Set
	End Property
	Property TargetTo As Int16
		Get
			Return WaterAndFeedBreeder.TargetTo
		End Get
		Set (value As Int16)
			WaterAndFeedBreeder.TargetTo = value
		End Set
	End Property
	Property LineDown1 As Int16
		Get
			Return WaterAndFeedBreeder.LineDown1
		End Get
		Set (value As Int16)
			WaterAndFeedBreeder.LineDown1 = value
		End Set
	End Property
	Property LineDown2 As Int16
		Get
			Return WaterAndFeedBreeder.LineDown2
		End Get
		Set (value As Int16)
			WaterAndFeedBreeder.LineDown2 = value
		End Set
	End Property
	Property LineUp1 As Int16
		Get
			Return WaterAndFeedBreeder.LineUp1
		End Get
		Set (value As Int16)
			WaterAndFeedBreeder.LineUp1 = value
		End Set
	End Property
	Property LineUp2 As Int16
		Get
			Return WaterAndFeedBreeder.LineUp2
		End Get
		Set (value As Int16)
			WaterAndFeedBreeder.LineUp2 = value
		End Set
	End Property
    ''' <summary>
    ''' The cycle properties are typed Int16 while the struct fields are UInt16, so every get and
    ''' set converts between the two types.
    ''' </summary>
    Property WaterCycleOn As Int16
        Get
            Return WaterAndFeedBreeder.WaterCycleOn
        End Get
        Set(value As Int16)
            WaterAndFeedBreeder.WaterCycleOn = value
        End Set
    End Property
    Property WaterCycleOff As Int16
        Get
            Return WaterAndFeedBreeder.WaterCycleOff
        End Get
        Set(value As Int16)
            WaterAndFeedBreeder.WaterCycleOff = value
        End Set
    End Property
    Property FeederCycleOn As Int16
        Get
            Return WaterAndFeedBreeder.FeederCycleOn
        End Get
        Set(value As Int16)
            WaterAndFeedBreeder.FeederCycleOn = value
        End Set
    End Property
    Property FeederCycleOff As Int16
        Get
            Return WaterAndFeedBreeder.FeederCycleOff
        End Get
        Set(value As Int16)
            WaterAndFeedBreeder.FeederCycleOff = value
        End Set
    End Property
    Property AugerCycleOn As Int16
        Get
            Return WaterAndFeedBreeder.AugerCycleOn
        End Get
        Set(value As Int16)
            WaterAndFeedBreeder.AugerCycleOn = value
        End Set
    End Property
    Property AugerCycleOff As Int16
        Get
            Return WaterAndFeedBreeder.AugerCycleOff
        End Get
        Set(value As Int16)
            WaterAndFeedBreeder.AugerCycleOff = value
        End Set
    End Property


	Public Overrides Sub CopyData(data_direction As DataDirection)
		' Starts at 1, not 0, and the same variable is handed to every converter call, so the
		' order of the calls below fixes where each value sits in conv_buf.
		Dim offset As Integer = 1
		Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.TargetOffset, data_direction, offset)
		Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.TargetFrom, data_direction, offset)
		Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.TargetTo, data_direction, offset)
		Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.LineDown1, data_direction, offset)
		Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.LineDown2, data_direction, offset)
		Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.LineUp1, data_direction, offset)
		Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.LineUp2, data_direction, offset)
        Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.WaterCycleOn, data_direction, offset)
        Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.WaterCycleOff, data_direction, offset)
        Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.FeederCycleOn, data_direction, offset)
        Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.FeederCycleOff, data_direction, offset)
        Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.AugerCycleOn, data_direction, offset)
        Utilities.ElementConverterA(conv_buf, WaterAndFeedBreeder.AugerCycleOff, data_direction, offset)
    End Sub

	Public Overrides Sub SetRowsAndColsNum()
		' Column 0 holds the row name (GetMinMaxValue reads it) and column 1 the value; the 13
		' rows match the 13 struct fields.
		m_intTableTotalColumns = 2
		m_intTableTotalRows = 13
	End Sub


	Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, col_num As Integer, ByVal dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
		Dim item_value = 0
		Dim OtherValue = 0

		m_objNumricMinMaxValue.MaxValue = 0
		m_objNumricMinMaxValue.MinValue = 0
		m_objNumricMinMaxValue.Message = ""

		' Works on a copy of the table and clears any earlier error, so each check starts with no
		' error.
		m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy()
		m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
		m_objCheckValidationResult.ErrorMsg = ""

		Dim ParentName As String
		Dim ElementItem As String = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)
		' Only the part before the first dot picks the case; a name such as
		' "WaterAndFeed_TargetOffset.x" gives "WaterAndFeed_TargetOffset", and a name with no dot
		' is used whole.
		Dim Elements As String() = ElementItem.ToString().Split(New Char() {"."c})

		ParentName = Elements(0)

		' Only the target-offset row gets a range, from DiffToView(-10) up to DiffToView(0); every
		' other row returns 0 for both limits and an empty message.
		Select Case (ParentName)
			Case "WaterAndFeed_TargetOffset"
				m_objNumricMinMaxValue.MaxValue = DiffToView(0)
				m_objNumricMinMaxValue.MinValue = DiffToView(-10)
		End Select

		Return m_objNumricMinMaxValue
	End Function

	Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
		dg_table(0, 1) = FromNumToTime(WaterAndFeedBreeder.TargetFrom)
		dg_table(1, 1) = FromNumToTime(WaterAndFeedBreeder.TargetTo)
        dg_table(2, 1) = DiffToView((WaterAndFeedBreeder.TargetOffset))
		dg_table(3, 1) = FromNumToTime(WaterAndFeedBreeder.LineDown1)
		dg_table(4, 1) = FromNumToTime(WaterAndFeedBreeder.LineUp1)
		dg_table(5, 1) = FromNumToTime(WaterAndFeedBreeder.LineDown2)
		dg_table(6, 1) = FromNumToTime(WaterAndFeedBreeder.LineUp2)
        dg_table(7, 1) = WaterAndFeedBreeder.WaterCycleOn
        dg_table(8, 1) = WaterAndFeedBreeder.WaterCycleOff
        dg_table(9, 1) = WaterAndFeedBreeder.FeederCycleOn
        dg_table(10, 1) = WaterAndFeedBreeder.FeederCycleOff
        ' When AdvanceFeed is set, rows 11 and 12 are not written and keep whatever they already
        ' held.
        If Not AdvanceFeed Then
            dg_table(11, 1) = WaterAndFeedBreeder.AugerCycleOn
            dg_table(12, 1) = WaterAndFeedBreeder.AugerCycleOff
        End If
        ' Called after all value cells are filled.
        UpdateHelpArray(dg_table)
	End Sub

	Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, _
												ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, _
												Optional combo_strings As List(Of String) = Nothing)
		' Appends rows in the same order ConvertDataFromStructureToDataTable fills them. row_num
		' is passed ByRef and advanced by increase for each row, so the caller's counter ends past
		' the last row added: 11 rows with AdvanceFeed set, 13 without.
		With dg_table
			.AddRow()
			.item(increase(row_num), 1) = FromNumToTime(WaterAndFeedBreeder.TargetFrom)
			.AddRow()
            .item(increase(row_num), 1) = FromNumToTime(WaterAndFeedBreeder.TargetTo)
            .AddRow()
            .item(increase(row_num), 1) = DiffToView(WaterAndFeedBreeder.TargetOffset)
            .AddRow()
            .item(increase(row_num), 1) = FromNumToTime(WaterAndFeedBreeder.LineDown1)
            .AddRow()
            .item(increase(row_num), 1) = FromNumToTime(WaterAndFeedBreeder.LineUp1)
            .AddRow()
            .item(increase(row_num), 1) = FromNumToTime(WaterAndFeedBreeder.LineDown2)
            .AddRow()
            .item(increase(row_num), 1) = FromNumToTime(WaterAndFeedBreeder.LineUp2)
            .AddRow()
            .item(increase(row_num), 1) = WaterAndFeedBreeder.WaterCycleOn
            .AddRow()
            .item(increase(row_num), 1) = WaterAndFeedBreeder.WaterCycleOff
            .AddRow()
            .item(increase(row_num), 1) = WaterAndFeedBreeder.FeederCycleOn
            .AddRow()
            .item(increase(row_num), 1) = WaterAndFeedBreeder.FeederCycleOff
            If Not AdvanceFeed Then
                .AddRow()
                .item(increase(row_num), 1) = WaterAndFeedBreeder.AugerCycleOn
                .AddRow()
                .item(increase(row_num), 1) = WaterAndFeedBreeder.AugerCycleOff
            End If
        End With
	End Sub


	Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
		Try
            ' Cells are looked up by row name rather than position, so grid row order does not
            ' matter here. FromTimeToNum and DiffToTransmit convert back from the forms
            ' FromNumToTime and DiffToView produce.
            WaterAndFeedBreeder.TargetFrom = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeed_TargetFrom"))
            WaterAndFeedBreeder.TargetTo = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeed_TargetTo"))
            WaterAndFeedBreeder.TargetOffset = DiffToTransmit((GetValueFromGridByName(dg_table, "WaterAndFeed_TargetOffset")))
            WaterAndFeedBreeder.LineDown1 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeed_Line_1_Down"))
            WaterAndFeedBreeder.LineUp1 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeed_Line_1_Up"))
            WaterAndFeedBreeder.LineDown2 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeed_Line_2_Down"))
            WaterAndFeedBreeder.LineUp2 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeed_Line_2_Up"))
            WaterAndFeedBreeder.WaterCycleOn = GetValueFromGridByName(dg_table, "WaterAndFeed_Water_Cycle_On")
            WaterAndFeedBreeder.WaterCycleOff = GetValueFromGridByName(dg_table, "WaterAndFeed_Water_Cycle_Off")
            WaterAndFeedBreeder.FeederCycleOn = GetValueFromGridByName(dg_table, "WaterAndFeed_Feeder_Cycle_On")
            WaterAndFeedBreeder.FeederCycleOff = GetValueFromGridByName(dg_table, "WaterAndFeed_Feeder_Cycle_Off")
            ' With AdvanceFeed set, the auger fields keep their previous values.
            If Not AdvanceFeed Then
                WaterAndFeedBreeder.AugerCycleOn = GetValueFromGridByName(dg_table, "WaterAndFeed_Auger_Cycle_On")
                WaterAndFeedBreeder.AugerCycleOff = GetValueFromGridByName(dg_table, "WaterAndFeed_Auger_Cycle_Off")
            End If
		Catch ex As Exception
			WriteErrorToFile("Sys_WaterAndFeed_Breeder", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString)
			AbortTransmit = True
		End Try
	End Sub
	''' <summary>
	''' Calls UpdateStruct with the default AbortTransmit, so a failed read is logged but no abort
	''' flag comes back to this method's caller.
	''' </summary>
	Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
		UpdateStruct(dg_table)
	End Sub


End Class
