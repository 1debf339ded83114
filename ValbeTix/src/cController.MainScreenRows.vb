' Builds and refreshes the per-room rows of the main-screen touch DataSets for dimmers, variable
' heaters, weight and temperature history, temperature sensors and relay equipment. Each Add
' method appends a row for one MainScreenParametersKeys value, usually only when the room
' configuration shows the matching device. It then stores that row's position in the parameters
' manager under a string key: MainScreenItemRowIndex for the main set and
' FastMainScreenItemRowIndex for the fast set. The matching Update method later reads that
' position back and writes ParameterValue, so Add must run for a key before its Update. Rows must
' not be removed or reordered in between, or the stored positions point at the wrong rows. Update
' methods repeat the Add conditions so they only touch rows that were created, and temperature
' sensors are the only items also mirrored into the fast DataSet.
Imports System.Linq.Enumerable
Imports System.Reflection
Imports AC2000_Breeder.BreederCabinet
Imports AC2000_Breeder.BreederController
Imports AC2000_Broiler.BroilerCabinet
Imports AC2000_Broiler.BroilerController
Imports ControllerConfiguration
Imports Communication
Imports CSharpLibraries
Imports DevicesGroupsManager
Imports GatewayCommObjects
Imports Irrigation
Imports Newtonsoft.Json
Imports PlatinumPro
Imports RNBLExtensions
Imports DalnoMex
Imports RSW2_Tables.DALTouch
Imports Smart_Tables
Imports ValbeTix.RNBL

Partial Public MustInherit Class cController

#Region " - Touch Module Tables  -"

#End Region

#Region " - Controller Variables - "

#End Region


#Region "  - DataTable Structures - "

    Private Sub AddDimmerParametersRows(ParameterKey As MainScreenParametersKeys)

        Dim intCurrentRowIndex As Integer
        Dim drParameterRow As DataRow

        ' The number GetNumberFromString derives from the key's name is used three ways: as the
        ' connection-check device number, as ParameterPosition, and as part of the index key.
        Dim DimmerNumber As Short = Utilities.GetNumberFromString(ParameterKey.ToString)

        ' B_68 controllers get no dimmer rows at all; on other types the row is added only when
        ' the LightDimmer group is connected for this key and number.
        If m_enumControllerType <> ControllerType.B_68 AndAlso IsDeviceConnectedByMainScreenParameter("LightDimmer", ParameterKey, TypeOfIO.Analog_Output, DimmerNumber) Then
            ' The row count read before Rows.Add is the zero-based index the new row will get;
            ' with 2 rows already present the new row is index 2.
            intCurrentRowIndex = m_dsMainScreenTouchData.Tables(ParameterTable.DimmerParametersList.ToString).Rows.Count

            drParameterRow = m_dsMainScreenTouchData.Tables(ParameterTable.DimmerParametersList.ToString).NewRow
            drParameterRow("ParameterRoomNumber") = RoomNumber
            ' ParameterKeyName is "Light" plus the number, but the index is stored under
            ' "LightDimmer" plus the number, which is the name UpdateDimmerParameter looks up, so
            ' the two spellings must not be swapped.
            drParameterRow("ParameterKeyName") = "Light" & DimmerNumber
            ' ParameterData is the total of installed LightDimmer analog outputs, the same value
            ' on every dimmer row.
            drParameterRow("ParameterData") = GetTotalInstalledDevicesForGroup("LightDimmer", TypeOfIO.Analog_Output)
            drParameterRow("ParameterCategory") = ParameterKey.ToString
            drParameterRow("ParameterPosition") = DimmerNumber
            ' Every dimmer row takes its unit type from LightDimmerValue1, whichever dimmer it
            ' describes.
            drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(MainScreenParametersKeys.LightDimmerValue1)

            m_dsMainScreenTouchData.Tables(ParameterTable.DimmerParametersList.ToString).Rows.Add(drParameterRow)
            m_objMainScreenParametersManager.MainScreenItemRowIndex("LightDimmer" & DimmerNumber) = intCurrentRowIndex
        End If

    End Sub
    ''' <summary>
    ''' Writes the current LightDimmerValue of one dimmer into the row stored by
    ''' AddDimmerParametersRows; both values of UpdateFromFast follow the same path.
    ''' </summary>
    Private Sub UpdateDimmerParameter(ParameterKey As MainScreenParametersKeys, Optional UpdateFromFast As Boolean = False)

        Dim RowIndex As Integer
        Dim DimmerNumber As Short

        DimmerNumber = Utilities.GetNumberFromString(ParameterKey.ToString)

        RowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex("LightDimmer" & DimmerNumber.ToString)

        Dim DimmerNumberDiff As Integer = 10
        ' GetValues returns the enum's members ordered by value, and the check below uses the
        ' member at array position ParameterKey + 11, not ParameterKey itself. Adding or removing
        ' enum members before that position changes which key is checked.
        Dim ParameterArray As Array = [Enum].GetValues(GetType(MainScreenParametersKeys))
        If IsDeviceConnectedByMainScreenParameter("LightDimmer", CInt(ParameterArray(ParameterKey + DimmerNumberDiff + 1)), TypeOfIO.Analog_Output, DimmerNumber) Then
            ' Only the value column changes; name, data and unit type stay as written at add time.
            m_dsMainScreenTouchData.Tables(ParameterTable.DimmerParametersList.ToString).Rows(RowIndex)("ParameterValue") = LightDimmerValue(DimmerNumber)
        End If


    End Sub
    ''' <summary>
    ''' Variable-heater rows go into the same DimmerParametersList table as dimmer rows, so both
    ''' kinds share one sequence of row indexes.
    ''' </summary>
    Private Sub AddVariableHeatParametersRows(ParameterKey As MainScreenParametersKeys)

        Dim intCurrentRowIndex As Integer
        Dim drParameterRow As DataRow
        Dim VariableHeatNumber As Short

        VariableHeatNumber = Utilities.GetNumberFromString(ParameterKey.ToString)

        If IsDeviceConnectedByMainScreenParameter("VariableHeat", ParameterKey, TypeOfIO.Analog_Output, VariableHeatNumber) Then
            intCurrentRowIndex = m_dsMainScreenTouchData.Tables(ParameterTable.DimmerParametersList.ToString).Rows.Count

            drParameterRow = m_dsMainScreenTouchData.Tables(ParameterTable.DimmerParametersList.ToString).NewRow()
            drParameterRow("ParameterRoomNumber") = RoomNumber
            drParameterRow("ParameterKeyName") = "VariableHeat" & VariableHeatNumber
            drParameterRow("ParameterData") = GetTotalInstalledDevicesForGroup("VariableHeat", TypeOfIO.Analog_Output)
            drParameterRow("ParameterCategory") = ParameterKey.ToString
            drParameterRow("ParameterPosition") = VariableHeatNumber
            ' As with dimmers, every heater row takes its unit type from the first heater's key.
            drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(MainScreenParametersKeys.VariableHeaterValue1)
            m_dsMainScreenTouchData.Tables(ParameterTable.DimmerParametersList.ToString).Rows.Add(drParameterRow)
            m_objMainScreenParametersManager.MainScreenItemRowIndex("VariableHeat" & VariableHeatNumber) = intCurrentRowIndex
        End If

    End Sub
    ''' <summary>
    ''' Unlike UpdateDimmerParameter, the connection check takes the member at position ParameterKey
    ''' in GetValues' array. That is ParameterKey itself only while member values match their
    ''' positions.
    ''' </summary>
    Private Sub UpdateVariableHeaterParameter(ParameterKey As MainScreenParametersKeys, Optional UpdateFromFast As Boolean = False)

        Dim RowIndex As Integer
        Dim HeaterNumber As Short

        HeaterNumber = Utilities.GetNumberFromString(ParameterKey.ToString)

        RowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex("VariableHeat" & HeaterNumber.ToString)

        Dim ParameterArray As Array = [Enum].GetValues(GetType(MainScreenParametersKeys))
        If IsDeviceConnectedByMainScreenParameter("VariableHeat", CInt(ParameterArray(ParameterKey)), TypeOfIO.Analog_Output, HeaterNumber) Then
            m_dsMainScreenTouchData.Tables(ParameterTable.DimmerParametersList.ToString).Rows(RowIndex)("ParameterValue") = VariableHeaterValue(HeaterNumber)
        End If

    End Sub
    ''' <summary>
    ''' Adds two rows per key to WeightParametersList, named key_AVG and key_TARGET, and stores each
    ''' index under the same name it was given.
    ''' </summary>
    Private Sub AddWeightHistoryRows(ParameterKey As MainScreenParametersKeys)
        Dim pt As ParameterTable = m_objMainScreenParametersManager.ItemTable(ParameterKey)
        Dim intCurrentRowIndex As Integer
        Dim drParameterRow As DataRow

        ' The index is counted from the table ItemTable reports for this key, read before the add;
        ' it matches the new row's position when that table is WeightParametersList.
        intCurrentRowIndex = m_dsMainScreenTouchData.Tables(pt.ToString).Rows.Count
        drParameterRow = m_dsMainScreenTouchData.Tables(ParameterTable.WeightParametersList.ToString).NewRow
        drParameterRow("ParameterRoomNumber") = RoomNumber
        drParameterRow("ParameterKeyName") = ParameterKey.ToString & "_AVG"
        drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
        m_dsMainScreenTouchData.Tables(ParameterTable.WeightParametersList.ToString).Rows.Add(drParameterRow)
        m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString & "_AVG") = intCurrentRowIndex

        ' Counted again after the first add, so the TARGET row's index is the AVG row's index plus
        ' one.
        intCurrentRowIndex = m_dsMainScreenTouchData.Tables(pt.ToString).Rows.Count
        drParameterRow = m_dsMainScreenTouchData.Tables(ParameterTable.WeightParametersList.ToString).NewRow
        drParameterRow("ParameterRoomNumber") = RoomNumber
        drParameterRow("ParameterKeyName") = ParameterKey.ToString & "_TARGET"
        drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
        m_dsMainScreenTouchData.Tables(ParameterTable.WeightParametersList.ToString).Rows.Add(drParameterRow)
        m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString & "_TARGET") = intCurrentRowIndex


    End Sub
    ''' <summary>
    ''' Fills both history rows from a single item value: AvgData goes into the _AVG row and
    ''' TargetData into the _TARGET row.
    ''' </summary>
    Private Sub UpdateWeightHistoryRows(ParameterKey As MainScreenParametersKeys)

        Dim RowIndex As Integer

        Dim strParamValue As String


        RowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString & "_AVG")
        Dim dr As DataRow
        dr = m_dsMainScreenTouchData.Tables(ParameterTable.WeightParametersList.ToString).Rows(RowIndex)
        ' The item value is read late-bound and its AvgData must be a List(Of Single). The numbers
        ' are joined with semicolons, so 20.5, 21 and 22 become "20.5;21;22" with the decimal sign
        ' of the current culture. An empty list gives an empty string.
        strParamValue = String.Join(";", CType(m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber).AvgData, List(Of Single)))
        dr("ParameterValue") = strParamValue


        RowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString & "_TARGET")
        dr = m_dsMainScreenTouchData.Tables(ParameterTable.WeightParametersList.ToString).Rows(RowIndex)
        strParamValue = String.Join(";", CType(m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber).TargetData, List(Of Single)))
        dr("ParameterValue") = strParamValue

    End Sub
    ''' <summary>
    ''' Same two-row layout as AddWeightHistoryRows, but in TemperatureParametersList, which also
    ''' holds sensor rows, so history and sensor rows share one index sequence.
    ''' </summary>
    Private Sub AddTemperatureHistoryRows(ParameterKey As MainScreenParametersKeys)
        Dim pt As ParameterTable = m_objMainScreenParametersManager.ItemTable(ParameterKey)
        Dim intCurrentRowIndex As Integer
        Dim drParameterRow As DataRow

        intCurrentRowIndex = m_dsMainScreenTouchData.Tables(pt.ToString).Rows.Count
        drParameterRow = m_dsMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).NewRow
        drParameterRow("ParameterRoomNumber") = RoomNumber
        drParameterRow("ParameterKeyName") = ParameterKey.ToString & "_AVG"
        drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
        m_dsMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).Rows.Add(drParameterRow)
        m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString & "_AVG") = intCurrentRowIndex

        intCurrentRowIndex = m_dsMainScreenTouchData.Tables(pt.ToString).Rows.Count
        drParameterRow = m_dsMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).NewRow
        drParameterRow("ParameterRoomNumber") = RoomNumber
        drParameterRow("ParameterKeyName") = ParameterKey.ToString & "_TARGET"
        drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
        m_dsMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).Rows.Add(drParameterRow)
        m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString & "_TARGET") = intCurrentRowIndex

    End Sub
    Private Sub UpdateTemperatureHistoryRows(ParameterKey As MainScreenParametersKeys)

        Dim RowIndex As Integer

        Dim strParamValue As String


        RowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString & "_AVG")
        Dim dr As DataRow
        dr = m_dsMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).Rows(RowIndex)
        ' TargetData below is converted the same way; a value that is not a List(Of Single) makes
        ' the CType throw.
        strParamValue = String.Join(";", CType(m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber).AvgData, List(Of Single)))
        dr("ParameterValue") = strParamValue


        RowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString & "_TARGET")
        dr = m_dsMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).Rows(RowIndex)
        strParamValue = String.Join(";", CType(m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber).TargetData, List(Of Single)))
        dr("ParameterValue") = strParamValue

    End Sub
    ''' <summary>
    ''' Decides whether a key gets a temperature row. UpdateTemperatureSensorParameter repeats these
    ''' same conditions so only added keys are refreshed, and a change to one must be made in both.
    ''' </summary>
    Private Sub AddTemperatureSensorsRows(ParameterKey As MainScreenParametersKeys)

        ' Meat thermometer keys are dropped unless emergency cards are installed, before any
        ' controller-type test.
        If ParameterKey = MainScreenParametersKeys.Meat_Thermometer1_Sensor OrElse ParameterKey = MainScreenParametersKeys.Meat_Thermometer2_Sensor Then
            If Not IsEmergencyCardsInstalled Then
                Return
            End If
        End If
        ' On B_61, keys below 160 are added with no connection check; B_61 keys from 160 up go
        ' through the general conditions below.
        If m_enumControllerType = ControllerType.B_61 AndAlso CInt(ParameterKey) < 160 Then 'We are not adding solenoid of nozzles. Only sensors.
            AddTempSensorRows(ParameterKey)
        Else
            'We add Temperature sensor only if it exist in Room config
            If (IsDeviceConnectedByMainScreenParameter("Temperature", ParameterKey, TypeOfIO.Analog_Input) AndAlso ParameterKey.ToString().Contains("Sensor")) _
                OrElse (IsDeviceConnectedByMainScreenParameter("EggCounter", ParameterKey, TypeOfIO.Analog_Input) AndAlso ParameterKey.ToString().Contains("Counter")) OrElse
                (IsBreeder AndAlso (ParameterKey.ToString.Contains("Room") OrElse ParameterKey.ToString.Contains("Feed"))) OrElse
                (ParameterKey.ToString.Contains("Tunnel") OrElse ParameterKey.ToString.Contains("Attic") OrElse ParameterKey.ToString.Contains("Ammonia") OrElse
                (ParameterKey.ToString.Contains("HeatZona") AndAlso m_enumControllerType >= ControllerType.B_1 AndAlso m_enumControllerType <= ControllerType.B_32) OrElse ParameterKey.ToString.Contains("Emergency")) Then

                ' A key passes when its group is connected and its name fits: Temperature with
                ' "Sensor", or EggCounter with "Counter". Name alone is also enough for Room or
                ' Feed on breeders, for Tunnel, Attic, Ammonia or Emergency, and for HeatZona on
                ' B_1 to B_32. Contains matches the word anywhere in the member name.
                AddTempSensorRows(ParameterKey)
            End If


        End If

    End Sub
    ''' <summary>
    ''' Adds one sensor row to TemperatureParametersList in both the main and the fast DataSets,
    ''' each with its own index map, so UpdateTempSensor can fill either one.
    ''' </summary>
    Private Sub AddTempSensorRows(ParameterKey As MainScreenParametersKeys)
        Dim pt As ParameterTable = m_objMainScreenParametersManager.ItemTable(ParameterKey)
        Dim intCurrentRowIndex As Integer
        Dim drParameterRow As DataRow
        Dim ParamName As String = String.Empty

        'For MainScreen Parameters 
        intCurrentRowIndex = m_dsMainScreenTouchData.Tables(pt.ToString).Rows.Count

        ' The main index comes from the count of the key's ItemTable, read before the add, as in
        ' the history rows.
        drParameterRow = m_dsMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).NewRow
        drParameterRow("ParameterRoomNumber") = RoomNumber
        drParameterRow("ParameterKeyName") = ParameterKey.ToString
        drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
        ParamName = m_objMainScreenParametersManager.GetItemNameByKey(ParameterKey, Lang.English)
        ' Heat and Cool keys keep the full English name in both tables.
        If ParameterKey.ToString.Contains("Heat") OrElse ParameterKey.ToString.Contains("Cool") Then
            drParameterRow("ParameterDisplayName") = ParamName
        Else
            ' Other names are cut to their first word plus a trailing number: "Temperature Sensor
            ' 3" becomes "Temp. 3" and "Outside Air" becomes "Outside". HeatZona keys contain
            ' "Heat", so they keep their full name.
            Dim words = ParamName.Split({" "c})
            If words(0) = "Temperature" Then
                words(0) = "Temp."
            End If
            ' Split returns at least one element even for an empty name, so the words(0) test
            ' above does not fail on an empty name.
            If words.Count > 0 Then
                If words.Count > 1 Then
                    ' The last word is kept only if IsNumeric accepts it, so "Room Temp High"
                    ' gives "Room".
                    ParamName = words(0) & IIf(IsNumeric(words(words.Count - 1)), " " & words(words.Count - 1), String.Empty)
                Else
                    ParamName = words(0)
                End If

            Else
                ParamName = String.Empty
            End If
            drParameterRow("ParameterDisplayName") = ParamName
        End If
        ' Only the main row gets the degree sign; the fast row below sets no UnitOfMeasurement.
        drParameterRow("UnitOfMeasurement") = "°"
        m_dsMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).Rows.Add(drParameterRow)
        m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString) = intCurrentRowIndex

        'Fast MainScreen Parameters
        intCurrentRowIndex = m_dsFastMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).Rows.Count
        ' The fast row reuses the display name worked out above, whether full or shortened, and
        ' its index is counted from the fast table itself.
        drParameterRow = m_dsFastMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).NewRow
        drParameterRow("ParameterRoomNumber") = RoomNumber
        drParameterRow("ParameterKeyName") = ParameterKey.ToString
        drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
        drParameterRow("ParameterDisplayName") = ParamName
        m_dsFastMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).Rows.Add(drParameterRow)
        m_objMainScreenParametersManager.FastMainScreenItemRowIndex(ParameterKey.ToString) = intCurrentRowIndex


    End Sub
    Private Sub UpdateTemperatureSensorParameter(ParameterKey As MainScreenParametersKeys, Optional UpdateFromFast As Boolean = False)

        ' B_61 updates every key without the connection checks. Keys with no row are skipped
        ' by the RowIndex checks in UpdateTempSensor.
        If m_enumControllerType = ControllerType.B_61 Then
            UpdateTempSensor(ParameterKey, UpdateFromFast)
        Else
            ' Keys from other controller types must pass the same tests AddTemperatureSensorsRows
            ' used, starting with the meat thermometer rule, so a key that got no row is not
            ' looked up.
            If (ParameterKey <> MainScreenParametersKeys.Meat_Thermometer1_Sensor AndAlso ParameterKey <> MainScreenParametersKeys.Meat_Thermometer2_Sensor) OrElse IsEmergencyCardsInstalled Then
                If (IsDeviceConnectedByMainScreenParameter("Temperature", ParameterKey, TypeOfIO.Analog_Input) AndAlso ParameterKey.ToString().Contains("Sensor")) _
                     OrElse (IsDeviceConnectedByMainScreenParameter("EggCounter", ParameterKey, TypeOfIO.Analog_Input) AndAlso ParameterKey.ToString().Contains("Counter")) OrElse
                    (IsBreeder AndAlso (ParameterKey.ToString.Contains("Room") OrElse ParameterKey.ToString.Contains("Feed"))) OrElse
                                                           (ParameterKey.ToString.Contains("Tunnel") OrElse ParameterKey.ToString.Contains("Attic") OrElse ParameterKey.ToString.Contains("Ammonia") OrElse
                                                           (ParameterKey.ToString.Contains("HeatZona") AndAlso m_enumControllerType >= ControllerType.B_1 AndAlso m_enumControllerType <= ControllerType.B_32) OrElse ParameterKey.ToString.Contains("Emergency")) Then

                    UpdateTempSensor(ParameterKey, UpdateFromFast)
                End If
            End If

        End If


    End Sub
    ''' <summary>
    ''' Writes one sensor reading into the fast row (value only) or into the main row (value plus
    ''' icon), depending on UpdateFromFast.
    ''' </summary>
    Private Sub UpdateTempSensor(ParameterKey As MainScreenParametersKeys, Optional UpdateFromFast As Boolean = False)
        Try


            Dim dr As DataRow
            ' The item value is converted with CStr; "- - -" and any value containing "(" are not
            ' treated as regular readings when the icon is chosen.
            Dim strParamValue As String = CStr(m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber))
            Dim RowIndex As Integer
            Dim IsRegularIcon As Boolean = False

            ' Example: "23.5" is regular; "(23.5)" is not regular and is written as "23.5"; "- -
            ' -" is written unchanged and gets no icon.
            If strParamValue <> "- - -" AndAlso Not strParamValue.Contains("(") Then
                IsRegularIcon = True
            End If
            strParamValue = strParamValue.Replace("(", "").Replace(")", "")
            If UpdateFromFast Then
                ' As in the main path, a key with no fast row is ignored.
                RowIndex = m_objMainScreenParametersManager.FastMainScreenItemRowIndex(ParameterKey.ToString)
                If RowIndex >= 0 Then
                    dr = m_dsFastMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).Rows(RowIndex)
                    dr("ParameterValue") = strParamValue
                End If
            Else
                RowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString)
                If RowIndex >= 0 Then 'If group not exist - ignore
                    dr = m_dsMainScreenTouchData.Tables(ParameterTable.TemperatureParametersList.ToString).Rows(RowIndex)
                    ' Icon is cleared on every main update, so a sensor whose reading stops being
                    ' regular loses its default icon.
                    dr("Icon") = ""
                    ' Icon 1 is set only for regular readings from keys inside the installed
                    ' Temperature sensor range.
                    If IsRegularIcon AndAlso IsParameterIsPureTemperatureSensor(ParameterKey) Then
                        dr("Icon") = 1 'Default icon
                    End If
                    dr("ParameterValue") = strParamValue
                End If
            End If

        Catch ex As Exception
            ' Any failure is logged with the key and controller type and not rethrown, so it never
            ' reaches the caller.
            Utilities.WriteErrorToFile("cController", "UpdateTempSensor", 0, 0, "exception: " & ex.ToString & " ParameterKey: " & ParameterKey.ToString & "is not part of controller " & m_enumControllerType, 0, False, "", Nothing, Nothing, Nothing)

        End Try
    End Sub
    ''' <summary>
    ''' True when CheckMinMaxValue places the key between Temperature1Sensor and Temperature1Sensor
    ''' plus the count of installed Temperature analog inputs. With 4 installed, the bounds are
    ''' Temperature1Sensor and Temperature1Sensor + 4.
    ''' </summary>
    Private Function IsParameterIsPureTemperatureSensor(ParameterKey As MainScreenParametersKeys) As Boolean

        Try
            Dim total As Integer

            total = GetTotalInstalledDevicesForGroup("Temperature", TypeOfIO.Analog_Input)

            Return Utilities.CheckMinMaxValue(ParameterKey, MainScreenParametersKeys.Temperature1Sensor, MainScreenParametersKeys.Temperature1Sensor + total)
        Catch ex As Exception
            ' Any exception, including one from the group count, yields False, so the caller sets
            ' no default icon.
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Returns the same shortened name AddTempSensorRows builds for keys without Heat or Cool;
    ''' "Temperature 12" gives "Temp. 12". The two copies of this logic must change together to keep
    ''' names consistent.
    ''' </summary>
    Private Function SetTemperatureSensorDisplayName(ParameterKey As MainScreenParametersKeys) As String

        Dim ParamDisplayName As String

        Dim ParamName As String = m_objMainScreenParametersManager.GetItemNameByKey(ParameterKey, Lang.English)

        Dim words = ParamName.Split({" "c})
        If words(0) = "Temperature" Then
            words(0) = "Temp."
        End If
        If words.Count > 0 Then
            If words.Count > 1 Then
                ParamDisplayName = words(0) & IIf(IsNumeric(words(words.Count - 1)), " " & words(words.Count - 1), String.Empty)
            Else
                ParamDisplayName = words(0)
            End If

        Else
            ParamDisplayName = String.Empty
        End If

        Return ParamDisplayName

    End Function
    ''' <summary>
    ''' Adds an EquipmentList row for a relay device. The first matching controller-type rule wins,
    ''' and only the final general rule needs installed digital outputs and fills ParameterData.
    ''' </summary>
    Private Sub AddRelaysDevicesRows(ParameterKey As MainScreenParametersKeys)
        Dim drParameterRow As DataRow
        Dim RowIndex As Integer
        ' B_61 keys below 160 are added with no check and with the Hebrew name; higher B_61 keys
        ' fall through to the installed-output rule at the end.
        If m_enumControllerType = ControllerType.B_61 AndAlso CInt(ParameterKey) < 160 Then 'We are not adding nozzles. Only actuators.
            RowIndex = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows.Count
            drParameterRow = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).NewRow
            drParameterRow("ParameterRoomNumber") = RoomNumber
            drParameterRow("ParameterKeyName") = ParameterKey.ToString
            drParameterRow("ParameterDisplayName") = m_objMainScreenParametersManager.GetItemNameByKey(ParameterKey, Lang.Hebrew)
            drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
            m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows.Add(drParameterRow)
            m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString) = RowIndex
        Else
            ' On B_1 to B_32, names containing Cooling, Heaters or Foggers are added with no
            ' installation check and return early; other names fall through.
            If m_enumControllerType >= ControllerType.B_1 AndAlso m_enumControllerType <= ControllerType.B_32 Then
                If ParameterKey.ToString.Contains("Cooling") OrElse ParameterKey.ToString.Contains("Heaters") OrElse ParameterKey.ToString.Contains("Foggers") Then
                    RowIndex = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows.Count
                    drParameterRow = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).NewRow
                    drParameterRow("ParameterRoomNumber") = RoomNumber
                    drParameterRow("ParameterKeyName") = ParameterKey.ToString
                    drParameterRow("ParameterDisplayName") = m_objMainScreenParametersManager.GetItemNameByKey(ParameterKey, Lang.English)
                    drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
                    m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows.Add(drParameterRow)
                    m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString) = RowIndex
                    Return
                End If
            End If


            ' B_68 adds these name matches with the Hebrew display name and returns. Because
            ' Contains is used, "Fan1" also matches any longer name that contains Fan1.
            If m_enumControllerType = ControllerType.B_68 Then
                If ParameterKey.ToString.Contains("Cooling_Smart") OrElse
                ParameterKey.ToString.Contains("Light_Smart") OrElse
                ParameterKey.ToString.Contains("Floor_Heater") OrElse
                ParameterKey.ToString.Contains("Room_Heater") OrElse
                        ParameterKey.ToString.Contains("Fan1") OrElse
                        ParameterKey.ToString.Contains("Fan2") OrElse
                        ParameterKey.ToString.Contains("Fan3") OrElse
                        ParameterKey.ToString.Contains("Fan4") OrElse
                        ParameterKey.ToString.Contains("Fan5") OrElse
                        ParameterKey.ToString.Contains("Fan6") OrElse
                         ParameterKey.ToString.Contains("Fan7") OrElse
                        ParameterKey.ToString.Contains("Fan8") OrElse
                        ParameterKey.ToString.Contains("Fan9") Then


                    RowIndex = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows.Count
                    drParameterRow = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).NewRow
                    drParameterRow("ParameterRoomNumber") = RoomNumber
                    drParameterRow("ParameterKeyName") = ParameterKey.ToString
                    drParameterRow("ParameterDisplayName") = m_objMainScreenParametersManager.GetItemNameByKey(ParameterKey, Lang.Hebrew)
                    drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)

                    m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows.Add(drParameterRow)
                    m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString) = RowIndex
                    Return
                End If

            End If

            ' General rule: a row is added only if the group MainScreenParameterToDeviceGroup maps
            ' the key to has at least one installed digital output. ParameterData stores that
            ' count, so 3 installed outputs gives 3.
            If GetTotalInstalledDevicesForGroup(MainScreenParameterToDeviceGroup(ParameterKey), TypeOfIO.Digital_Output) > 0 Then
                RowIndex = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows.Count
                drParameterRow = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).NewRow
                drParameterRow("ParameterRoomNumber") = RoomNumber
                drParameterRow("ParameterKeyName") = ParameterKey.ToString
                drParameterRow("ParameterDisplayName") = m_objMainScreenParametersManager.GetItemNameByKey(ParameterKey, Lang.English)
                drParameterRow("ParameterUnitType") = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
                drParameterRow("ParameterData") = GetTotalInstalledDevicesForGroup(MainScreenParameterToDeviceGroup(ParameterKey), TypeOfIO.Digital_Output)
                m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows.Add(drParameterRow)
                m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString) = RowIndex

            End If
        End If
    End Sub
    ''' <summary>
    ''' Refreshes ParameterValue for one equipment row by repeating the rules of
    ''' AddRelaysDevicesRows; an index of -1 marks a key with no row.
    ''' </summary>
    Private Sub UpdateRelaysDevicesRows(ParameterKey As MainScreenParametersKeys)


        Dim RowIndex As Integer = m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString)
        Dim dr As DataRow

        If RowIndex <> -1 Then
            ' On B_61 every key with a row is refreshed, including keys added by the general rule.
            If m_enumControllerType = ControllerType.B_61 Then
                dr = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows(RowIndex)

                dr("ParameterValue") = m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber)
            Else
                ' These branches do not return, so a key matched by a type rule can be written a
                ' second time by the general rule below when its group has installed outputs.
                If m_enumControllerType >= ControllerType.B_1 AndAlso m_enumControllerType <= ControllerType.B_32 Then
                    If ParameterKey.ToString.Contains("Cooling") OrElse ParameterKey.ToString.Contains("Heaters") OrElse ParameterKey.ToString.Contains("Foggers") Then
                        dr = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows(RowIndex)

                        dr("ParameterValue") = m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber)
                    End If
                End If
                If m_enumControllerType = ControllerType.B_68 Then
                    If ParameterKey.ToString.Contains("Cooling_Smart") OrElse
            ParameterKey.ToString.Contains("Light_Smart") OrElse
            ParameterKey.ToString.Contains("Floor_Heater") OrElse
            ParameterKey.ToString.Contains("Room_Heater") OrElse
                    ParameterKey.ToString.Contains("Fan1") OrElse
                        ParameterKey.ToString.Contains("Fan2") OrElse
                        ParameterKey.ToString.Contains("Fan3") OrElse
                       ParameterKey.ToString.Contains("Fan4") OrElse
                         ParameterKey.ToString.Contains("Fan5") OrElse
                         ParameterKey.ToString.Contains("Fan6") OrElse
                           ParameterKey.ToString.Contains("Fan7") OrElse
                         ParameterKey.ToString.Contains("Fan8") OrElse
                         ParameterKey.ToString.Contains("Fan9") Then

                        dr = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows(RowIndex)

                        dr("ParameterValue") = m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber)

                    End If

                End If

                ' Only rows that pass this check get IsDeviceActive set; rows updated only by the
                ' type rules above are left without it by this method.
                If GetTotalInstalledDevicesForGroup(MainScreenParameterToDeviceGroup(ParameterKey), TypeOfIO.Digital_Output) > 0 Then
                    dr = m_dsMainScreenTouchData.Tables(ParameterTable.EquipmentList.ToString).Rows(RowIndex)

                    dr("ParameterValue") = m_objMainScreenParametersManager.GetItemValueByKey(ParameterKey, m_intControllerNumber)

                    'This is precooling parameters - used for See request
                    'List Of Device will be loaded on See request.
                    If ParameterKey = MainScreenParametersKeys.PreCooling_Motor Or ParameterKey = MainScreenParametersKeys.PreCooling_Pump Then
                        dr("IsDeviceActive") = True

                    Else
                        ' Every other equipment row passing the check is marked inactive on each
                        ' refresh, whatever its value.
                        dr("IsDeviceActive") = False
                    End If


                End If
            End If
        End If
    End Sub

#End Region

End Class
