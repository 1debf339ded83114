' Passes a controller settings record, one field at a time, between the smart table's conversion
' buffer and a structSettings value, in a direction chosen by the caller. CopyData stores that
' direction, starts a shared index at 1 and runs one Copy method per settings group in a fixed
' order. Each group method hands every field, and every array element separately, to
' Utilities.ElementConverterA together with conv_buf, the stored direction and the index. The
' index travels ByRef down the whole chain, so the order of groups, and of fields inside each
' group, decides which field meets which index value. The constructor fixes the table's command
' ID, record size and display flags, and InitializeTable defers entirely to the base class.
Imports DalnoMex

Partial Public Class Settings
    Inherits SolnoLio.cSmartTable

    Const ParamNameColumn As Byte = 2


    ''' <summary>
    ''' The single settings record every Copy method hands to the converter; its field layout and
    ''' the call order below must stay in step.
    ''' </summary>
    Dim m_structSettings As New structSettings
    Dim m_dgt As datagridTable

    Protected header_rows() As Byte  'The first row in each parameter
    Protected header_rows_list As New List(Of Integer)
    Protected combo_rows As New List(Of Object)
    Protected Decimal_rows As New List(Of Object)

    ''' <summary>
    ''' Read by every Copy method instead of being passed as a parameter, so a group method called
    ''' on its own uses the last direction CopyData stored, or this default if CopyData has not yet
    ''' run.
    ''' </summary>
    Dim m_enumDataDirection As DataDirection = DataDirection.FromDeviceValuesIntoGUI

    Dim m_intHeaderRowIndex As Integer
    Dim m_intRowIndex As Integer = 0
    Dim m_intDecimalRowIndex As Integer
    Dim m_intMinValue, m_intMaxValue, m_intValue As Object
    Dim NUM_OF_ROW_FOR_CYCLE_AND_CURVE As Byte
    ''' <summary>
    ''' These assignments come after MyBase.New, so they replace whatever the base constructor set:
    ''' the table's command ID, hidden column headers, no send-to, and a record size of 1.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 26
        _ShowColumnsHeader = False
        enable_send_to = False
        m_intRecordSize = 1
    End Sub
    ''' <summary>
    ''' No settings-specific preparation is done here; the preferences and related objects go
    ''' straight to the base table.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    ''' <summary>
    ''' The same method serves both directions, because every field goes through one converter call
    ''' that takes the stored direction, so reading and writing share one field order.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        m_enumDataDirection = data_direction
        ' The cursor starts at 1, not 0. Because each Copy method takes it ByRef, the value one
        ' group leaves behind is where the next group starts; reordering or dropping a call shifts
        ' every later field.
        Dim index As Integer = 1
        CopyVarFanDataBySpeed(index)
        CopyVarFan2DataBySpeed(index)
        CopyVarHeatData(index)
        CopyMVFansData(index)
        CopyOnOffFansData(index)
        CopyCoolingData(index)
        CopyRoomHeatData(index)
        CopyFloorHeatData(index)
        CopyCurtainData(index)
        CopyNaturalData(index)
        CopyTimerData(index)
        CopyInletData(index)
        CopyLightData(index)
    End Sub

    ''' <summary>
    ''' Makes 15 converter calls: six scalars from Diff_On to Volt_Max, four min elements, four max
    ''' elements, then MV_FromDay.
    ''' </summary>
    Sub CopyVarFanDataBySpeed(ByRef index As Integer)

        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.Diff_On, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.Diff, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.Band_Width, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.MV_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.Volt_Min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.Volt_Max, m_enumDataDirection, index)
        ' All four min entries come before any max entry, so the sequence is min(0) to min(3) and
        ' then max(0) to max(3), not interleaved min and max pairs.
        For value As Byte = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.min(value), m_enumDataDirection, index)
        Next
        For value As Byte = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.max(value), m_enumDataDirection, index)
        Next
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.MV_FromDay, m_enumDataDirection, index)

    End Sub
    ''' <summary>
    ''' Same layout as the first variable fan group but with no Diff_On, so it makes 14 calls rather
    ''' than 15, and it starts at Diff.
    ''' </summary>
    Sub CopyVarFan2DataBySpeed(ByRef index As Integer)

        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.Diff, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.Band_Width, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.MV_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.Volt_Min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.Volt_Max, m_enumDataDirection, index)
        For value As Byte = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.min(value), m_enumDataDirection, index)
        Next
        For value As Byte = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.max(value), m_enumDataDirection, index)
        Next
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.MV_FromDay, m_enumDataDirection, index)

    End Sub
    ''' <summary>
    ''' Makes eight calls. Here min and max are single values, not the four-element arrays used by
    ''' the fan groups.
    ''' </summary>
    Sub CopyVarHeatData(ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Diff_On, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Diff_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Band_Width, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Volt_Min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Volt_Max, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Sensor, m_enumDataDirection, index)
        ' min and max come last, after Sensor; their order here fixes where they fall in the
        ' sequence.
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.max, m_enumDataDirection, index)
    End Sub
    ''' <summary>
    ''' Record-major order: all four fields of entry 0 come before any field of entry 1, giving 8
    ''' calls in total.
    ''' </summary>
    Sub CopyMVFansData(ByRef index As Integer)
        ' The bounds 0 To 1 are inclusive, so exactly two MvFanSetting entries are touched; the
        ' array must have at least two elements.
        For value As Byte = 0 To 1
            Utilities.ElementConverterA(conv_buf, m_structSettings.MvFanSetting(value).MV_Off, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.MvFanSetting(value).TemperatureOn, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.MvFanSetting(value).TemperatureOff, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.MvFanSetting(value).FromDay, m_enumDataDirection, index)
        Next
    End Sub
    ''' <summary>
    ''' Walks eight entries (0 To 7 inclusive), each contributing Temp_On then Temp_Off, for 16
    ''' calls; the array must hold at least eight entries.
    ''' </summary>
    Sub CopyOnOffFansData(ByRef index As Integer)
        For value As Byte = 0 To 7
            Utilities.ElementConverterA(conv_buf, m_structSettings.OnOffFanSetting(value).Temp_On, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.OnOffFanSetting(value).Temp_Off, m_enumDataDirection, index)
        Next

    End Sub
    ''' <summary>
    ''' Makes five calls: the on and off temperatures, To_Hum, then the On_Sec and Off_Sec pair.
    ''' </summary>
    Sub CopyCoolingData(ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, m_structSettings.CoolingSetting.Temp_On, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.CoolingSetting.Temp_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.CoolingSetting.To_Hum, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.CoolingSetting.On_Sec, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.CoolingSetting.Off_Sec, m_enumDataDirection, index)

    End Sub
    ''' <summary>
    ''' Makes only two calls, Temp_On then Temp_Off. Floor heat below follows the same pair with
    ''' Sensor added as a third.
    ''' </summary>
    Sub CopyRoomHeatData(ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, m_structSettings.RoomHeatSetting.Temp_On, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.RoomHeatSetting.Temp_Off, m_enumDataDirection, index)

    End Sub
    Sub CopyFloorHeatData(ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, m_structSettings.FloorHeatSetting.Temp_On, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.FloorHeatSetting.Temp_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.FloorHeatSetting.Sensor, m_enumDataDirection, index)

    End Sub
    ''' <summary>
    ''' Each of the two curtain entries contributes 26 calls: 12 named scalars, Min_Vent_Pos1 to
    ''' Min_Vent_Pos7, then seven Min_Vent_Pos_ForFan elements. That makes 52 calls, with entry 0
    ''' completed before entry 1 begins.
    ''' </summary>
    Sub CopyCurtainData(ByRef index As Integer)
        For value As Byte = 0 To 1
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).OpenDiff, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).CloseDiff, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).CloseWindSpeed, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).delay, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).MinOpen, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).MaxOpen, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Step_Size, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).ActiveFans, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).WindDirFrom, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).WindDirTo, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).MinOpenWindSpeedIn, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).MinOpenWindSpeedOut, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos1, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos2, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos3, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos4, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos5, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos6, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos7, m_enumDataDirection, index)
            ' The fan-specific positions are listed element by element with indices 0 to 6, so
            ' Min_Vent_Pos_ForFan must hold at least seven elements, and adding an element means
            ' adding a line here.
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos_ForFan(0), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos_ForFan(1), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos_ForFan(2), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos_ForFan(3), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos_ForFan(4), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos_ForFan(5), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(value).Min_Vent_Pos_ForFan(6), m_enumDataDirection, index)

        Next
    End Sub

End Class
