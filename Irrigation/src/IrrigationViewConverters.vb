''' <summary>
''' Command ids, logger levels and the value-to-view converters that the irrigation tables call
''' and that no other part holds. Raw readings of 10000 mark a missing value and 10001 an
''' undefined one, as ECPHToView_Int does.
''' </summary>
Friend Module IrrigationViewConverters

    Public Enum E_TABLE_TYPE
        ActiveAlarm = 7
        WS_reply = &H3F
    End Enum

    Public Enum eCommandID
        CI_GetLastIrrLog = 78
    End Enum

    Public Enum enumLoggerLevel
        DEBUG
        INFO
        [ERROR]
    End Enum

    Public Enum ConstStringType
        EN
    End Enum

    Private Const NONE_VALUE As Single = 10000
    Private Const UNDEFINED_VALUE As Single = 10001

    Private Function FormatReading(ByVal Value As Object, ByVal Divider As Single, ByVal DisplayFormat As String) As String
        Dim number As Single = CSng(Value)
        If number = NONE_VALUE Then Return Utilities.DASHBOARD_NONE_STRING
        If number = UNDEFINED_VALUE Then Return "N/A"
        Return String.Format(DisplayFormat, number / Divider)
    End Function

    ''' <summary>
    ''' The text of a fixed string in the given language: the default filter name is "Filter",
    ''' followed by the filter number by the caller.
    ''' </summary>
    Public Function GetConstStringByEnumAndLang(ByVal Language As ConstStringType, ByVal Type As Utilities.CONST_STRING_ENUM_TYPES) As String
        Select Case Type
            Case Utilities.CONST_STRING_ENUM_TYPES.TEXT_DEFAULT_FILTER_NAME
                Return "Filter"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' EC and pH in hundredths (215 gives "2.15"). ForChart gives 0 for a missing reading, so that a
    ''' chart series stays numeric.
    ''' </summary>
    Public Function ECPHToView_Int(ByVal Value As Object, Optional ByVal ForChart As Boolean = False) As String
        If ForChart AndAlso (CSng(Value) = NONE_VALUE OrElse CSng(Value) = UNDEFINED_VALUE) Then Return "0"
        Return Utilities.ECPHToView_Int(Value)
    End Function

    Public Function FormattedWaterToView(ByVal Water As Single, Optional ByVal Unit As LengthUnits = LengthUnits.METERIC) As String
        Return Utilities.FormattedWaterToView(Water)
    End Function

    Public Function WaterToView(ByVal Water As Object) As String
        Return String.Format("{0:0.0}", CSng(Water))
    End Function

    Public Function WaterToViewN1(ByVal Water As Object) As String
        Return String.Format("{0:0.0}", CSng(Water))
    End Function

    ''' <summary>
    ''' The grid text of a water quantity back to the value sent to the controller.
    ''' </summary>
    Public Function WaterToTransmit(ByVal Water As Object) As Single
        Return CSng(Water)
    End Function

    Public Function PercentToViewN0(ByVal Percent As Object) As String
        Return String.Format("{0:0}", CSng(Percent))
    End Function

    ''' <summary>
    ''' Temperature and humidity in tenths, shown with one decimal: 253 gives "25.3".
    ''' </summary>
    Public Function TempToView_Int_N1(ByVal Temp As Object) As String
        Return FormatReading(Temp, 10, "{0:0.0}")
    End Function

    Public Function HumToView_Int_N1(ByVal Hum As Object) As String
        Return FormatReading(Hum, 10, "{0:0.0}")
    End Function

    ''' <summary>
    ''' Humidity in tenths; WithPercent adds the unit sign.
    ''' </summary>
    Public Function HumToView_Int(ByVal Hum As Object, ByVal WithPercent As Boolean) As String
        Dim text As String = FormatReading(Hum, 10, "{0:0.0}")
        If WithPercent AndAlso IsNumeric(text) Then Return text & "%"
        Return text
    End Function

    ''' <summary>
    ''' VPD in hundredths of kPa: 125 gives "1.25".
    ''' </summary>
    Public Function VpdToView_Int(ByVal Vpd As Object) As String
        Return FormatReading(Vpd, 100, "{0:0.00}")
    End Function

    ''' <summary>
    ''' Drain EC and drain meter readings in hundredths; WithUnit adds "%".
    ''' </summary>
    Public Function DrainToView_Int(ByVal Drain As Object, ByVal WithUnit As Boolean) As String
        Dim text As String = FormatReading(Drain, 100, "{0:0.00}")
        If WithUnit AndAlso IsNumeric(text) Then Return text & "%"
        Return text
    End Function

    ''' <summary>
    ''' Negative quantities mean "not measured" and show as the dashboard's none text.
    ''' </summary>
    Public Function FormatNa(ByVal Value As Object) As String
        If IsNumeric(Value) AndAlso CDbl(Value) < 0 Then Return Utilities.DASHBOARD_NONE_STRING
        Return CStr(Value)
    End Function

    ''' <summary>
    ''' The value, or "N/A" where it equals NaValue (the controller's marker for not available).
    ''' </summary>
    Public Function FormatNa_ByVal(ByVal Value As Object, ByVal NaValue As Object) As String
        If CDbl(Value) = CDbl(NaValue) Then Return "N/A"
        Return CStr(Value)
    End Function

    Public Function FormatOnOff(ByVal Value As Object) As Object
        If CInt(Value) = 0 Then Return "LangKey_Off"
        Return "LangKey_On"
    End Function

    ''' <summary>
    ''' Date bytes in day, month, year order: {5, 3, 24} gives "05/03/24".
    ''' </summary>
    Public Function FromDateArrayToDDMMYY(ByVal DateArray() As Byte) As String
        Return String.Format("{0:00}/{1:00}/{2:00}", DateArray(0), DateArray(1), DateArray(2))
    End Function

    ''' <summary>
    ''' The alarm message key. The engine passes True for controllers of versions 5 to 7.20 and up; their
    ''' codes name the same alarm list entries.
    ''' </summary>
    Public Function GetAlarmMessage(ByVal AlarmCode As Integer, ByVal NewerVersion As Boolean) As Object
        Return Utilities.GetAlarmMessage(AlarmCode)
    End Function

    ''' <summary>
    ''' The event message key, built as GetAlarmMessage builds an alarm's: code 12 with parameter 3
    ''' gives "Event_List_12||3".
    ''' </summary>
    Public Function GetEventMessage(ByVal EventCode As Integer, ByVal ParameterNum As Integer) As String
        Dim key As String = $"Event_List_{EventCode}"
        If ParameterNum <> 0 Then key = $"{key}{DELIM}{ParameterNum}"
        Return key
    End Function

    ''' <summary>
    ''' A status table's value for the given row; column 0 holds the row's name.
    ''' </summary>
    <Extension()>
    Public Sub AddData(ByVal Table As datagridTable, ByVal Data As Object, ByVal Row As Integer)
        Table.AddData(Data, Row, 1)
    End Sub

End Module
