' Adds to the controller class a nested preferences object and private routines that copy values
' from the controller's tables into one dashboard DataRow. Each fill routine loads a whole table
' with GetFullTableByClassType into a fresh datagridTable, and it writes row fields only when that
' call returns something other than Nothing. Curve-style tables choose the current row through
' FindTodayRowByDay, which compares their day column with the shared m_intGrowthDay field; the
' heater totals match on that field directly. When no row applies, a field gets
' DASHBOARD_NONE_STRING or, for some fields when the touch default-values setting is on,
' NULL_EMPTY_VAL.
Imports DalnoMex
Imports SolnoLio
Imports ValbeTix.PlatinumIncluder
Imports Communication
Imports DevicesGroupsManager
Imports ControllerConfiguration
Imports AC2000_Broiler
Imports PlatinumPro
Imports AC2000_Breeder
Imports BasePlatinum
Imports VelvonoNetworkManager
Imports SelveMex

Partial Friend Class cControl_PlatinumPro
    Inherits BasePlatinumController

    ''' <summary>
    ''' Carries configuration flags, card lists and delegates for the base initiator as public
    ''' fields. The list-backed properties copy the elements they are given into a new list, so
    ''' later changes to the caller's array or list do not reach the stored one.
    ''' </summary>
    Public Class PP_ProTablesPreferencesInitiatorObj
        Inherits TablesPreferencesInitiator

        Public DevicesGroupsManager As cDevicesGroupsManager
        Public Configurator As clsControllerConfiguratorManager

        ''' <summary>
        ''' Backing store for FeedInventory, held as a list but exposed as an array.
        ''' </summary>
        Private m_intFeedInventory As List(Of Single)

        Public NofAnalogInputCards As Object
        Public PlatinumVersion301AndUp As Object
        Public ByWeightCurvePoint As CurvePoint
        Public PressureCardFailed As YES_NO


        Private m_objRelaysCardInfo As List(Of Object)
        Public ArmControllerType As Boolean
        Public SetRelayLanguageGetStringFunction As cPlatinumTable.GetRelayLanguageStringDelegate
        Public PressureToViewFunction As PlatinumPro.modConsts.ValueConvertor

        Public FeedCycleInCycle As Boolean
        Public CurveSelector As Integer


        Public MinimumVentilation As YES_NO
        Public NaturalVentilation As YES_NO
        Public TunnelVentilation As YES_NO
        Public THI As YES_NO


        Public GrowingZone As Byte
        Public NumberOfSilos As Byte
        Public SiloSelected As Boolean
        Public FeedScaleFlag As Boolean
        Public FeedAreaFlag As YES_NO 'Feed Area Flag 
        Public WindChillFlag As Boolean 'Wind Chill Flag
        Public AdvanceFeed As Boolean 'Advance Feed Flag
        'Controller Type
        Public PlatinumType As ControllerType

        Public MemoryVersion As Short 'Memory Version

        'History
        Public HistoryViewItems As List(Of String)

        'Heat Mode
        Public HeatMode As VarHeatMode
        Public HeatCycle As YES_NO

        ''' <summary>
        ''' Get returns a new array on each call, so editing the result leaves the stored values
        ''' unchanged. Setting Nothing keeps the previous contents rather than clearing them.
        ''' </summary>
        Public Property FeedInventory() As Single()
            Get
                If m_intFeedInventory IsNot Nothing Then
                    Return m_intFeedInventory.ToArray
                Else
                    Return Nothing

                End If
            End Get
            Set(ByVal Value As Single())
                If Not IsNothing(Value) Then
                    m_intFeedInventory = New List(Of Single)
                    m_intFeedInventory.AddRange(Value)
                End If

            End Set
        End Property

        ''' <summary>
        ''' Unlike FeedInventory, the getter hands out the stored list itself, so a caller that
        ''' edits it changes the stored contents. The setter copies the elements into a new list and
        ''' ignores Nothing.
        ''' </summary>
        Public Property RelaysCardInfo() As List(Of Object)
            Get
                If Me.m_objRelaysCardInfo IsNot Nothing Then
                    Return m_objRelaysCardInfo
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As List(Of Object))
                If Not IsNothing(Value) Then
                    m_objRelaysCardInfo = New List(Of Object)
                    m_objRelaysCardInfo.AddRange(Value.ToArray)

                End If

            End Set
        End Property

        Private m_intListRelaySwitchCardType As List(Of SWITCHED_CARD_TYPE)
        ''' <summary>
        ''' The setter copies element by element into a fresh list; a Nothing value leaves the
        ''' current list in place.
        ''' </summary>
        Public Property ListRelaySwitchCardType() As List(Of SWITCHED_CARD_TYPE)
            Get
                If m_intListRelaySwitchCardType IsNot Nothing Then
                    Return m_intListRelaySwitchCardType
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As List(Of SWITCHED_CARD_TYPE))
                If Not IsNothing(Value) Then
                    m_intListRelaySwitchCardType = New List(Of SWITCHED_CARD_TYPE)
                    For index = 0 To Value.Count - 1
                        m_intListRelaySwitchCardType.Add(Value(index))
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' Passes the communication message assembly object straight to the base constructor.
        ''' </summary>
        Public Sub New(ByVal _objCommincationMessageAssembly As Object)
            MyBase.New(_objCommincationMessageAssembly)
        End Sub


        ''' <summary>
        ''' Runs the base disposal first, then releases this object's references.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
            m_intFeedInventory = Nothing

            ' Each slot is cleared before the list is dropped, because the RelaysCardInfo getter
            ' hands out this same list. Any caller still holding it will therefore see empty
            ' slots.
            If m_objRelaysCardInfo IsNot Nothing Then
                For index As Short = 0 To m_objRelaysCardInfo.Count - 1
                    m_objRelaysCardInfo(index) = Nothing
                Next
            End If
            m_objRelaysCardInfo = Nothing
            ListRelaySwitchCardType = Nothing
        End Sub
    End Class

#Region "Dashboard"


    ''' <summary>
    ''' Fill the temeperature fields in the Dashboard
    ''' </summary>
    ''' <param name="dataRow">a ref to the actual row in the DashBoard data table</param>
    ''' <param name="DashboardUnits">The general object that holds the units</param>
    ''' <remarks></remarks>
    Private Sub DashboardFillTempCurve(ByRef dataRow As DataRow, ByVal DashboardUnits As UnitsHolder)
        ' Copies today's target, low alarm and high alarm from the temperature curve. If the table
        ' cannot be loaded, the three fields are left untouched. The target value goes into the
        ' General_Hot field.
        Dim objThisTable As New datagridTable
        If GetFullTableByClassType(GetType(TemperatureCurve), objThisTable, False, True) IsNot Nothing Then
            Dim indexTodayRow As Integer = FindTodayRowByDay(objThisTable, "TemperatureCurve_Day")
            ' FindTodayRowByDay returns -1 when the table is empty or when its first row's day is
            ' 0 or later than the growth day. For example, rows with days 1, 7 and 14 at growth
            ' day 10 select the day-7 row.
            If indexTodayRow <> -1 Then
                dataRow.Item(DashboardHouseFields.General_Hot.ToString) = objThisTable.Item(indexTodayRow, "TemperatureCurve_Target")
                dataRow.Item(DashboardHouseFields.General_Low.ToString) = objThisTable.Item(indexTodayRow, "TemperatureCurve_Lo_Alarm")
                dataRow.Item(DashboardHouseFields.General_High.ToString) = objThisTable.Item(indexTodayRow, "TemperatureCurve_Hi_Alarm")
            Else
                dataRow.Item(DashboardHouseFields.General_Hot.ToString) = Utilities.DASHBOARD_NONE_STRING ' "None"
                dataRow.Item(DashboardHouseFields.General_Low.ToString) = Utilities.DASHBOARD_NONE_STRING
                dataRow.Item(DashboardHouseFields.General_High.ToString) = Utilities.DASHBOARD_NONE_STRING
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fill the Heater Total Runtime to the Dashboard
    ''' </summary>
    ''' <param name="dataRow">a ref to the actual row in the DashBoard data table</param>
    ''' <param name="DashboardUnits">The general object that holds the units</param>
    ''' <remarks></remarks>
    Private Sub DashboardFillHeatersTotal(ByRef dataRow As DataRow, ByVal DashboardUnits As UnitsHolder)
        ' Sums the on-times recorded for the current growth day. A row matches when its first
        ' column equals m_intGrowthDay, and every later column in that row is converted with
        ' FromTimeToNum and added to the running total.
        Dim objThisTable As New datagridTable
        Dim intCurrentTimeOn As Short = 0
        If GetFullTableByClassType(GetType(HistoryHeaters), objThisTable, False, True) IsNot Nothing Then
            For index = 0 To objThisTable.TheDataTable.Rows.Count - 1
                If CInt(objThisTable.Item(index, 0)) = m_intGrowthDay Then
                    For indexColumn = 1 To objThisTable.TheDataTable.Columns.Count - 1
                        intCurrentTimeOn = intCurrentTimeOn + Utilities.FromTimeToNum(objThisTable.Item(index, indexColumn))
                    Next
                End If
            Next
        End If
        ' The same table object is passed to the second load, and the total keeps accumulating, so
        ' radiant heater times are added to the regular heater times.
        If GetFullTableByClassType(GetType(HistoryRadiantHeaters), objThisTable, False, True) IsNot Nothing Then

            For index = 0 To objThisTable.TheDataTable.Rows.Count - 1
                If CInt(objThisTable.Item(index, 0)) = m_intGrowthDay Then
                    For indexColumn = 1 To objThisTable.TheDataTable.Columns.Count - 1
                        intCurrentTimeOn = intCurrentTimeOn + Utilities.FromTimeToNum(objThisTable.Item(index, indexColumn))
                    Next
                End If
            Next
        End If

        ' This field is written even if neither table loads, in which case it holds
        ' FromNumToTime(0).
        dataRow.Item(DashboardHouseFields.HeatersTotalRuntime.ToString) = Utilities.FromNumToTime(intCurrentTimeOn)
    End Sub


    ''' <summary>
    ''' Copies the CO2 and humidity high levels and the four silo low-feed alarms from the alarm
    ''' settings table. Each value is looked up by column name.
    ''' </summary>
    Private Sub DashboardFillAlarmsSettings(ByRef dataRow As DataRow, ByVal DashboardUnits As UnitsHolder)
        Dim objThisTable As New datagridTable
        If GetFullTableByClassType(GetType(AlarmSettingNew), _
                                   objThisTable, _
                                   True, _
                                   True) IsNot Nothing Then
            dataRow.Item(DashboardHouseFields.Settings_CO2High.ToString) = Utilities.GetValueFromGridByName(objThisTable, "Alarmset_Advanced_CO2HighLvl", 0, 0, Nothing)


            ' When the lookup yields a null and the touch default-values setting is on, the null
            ' is replaced with NULL_EMPTY_VAL.
            If dataRow.IsNull(DashboardHouseFields.Settings_CO2High.ToString) And modGlobals.config_set.TouchSet.AddDefaultValuesForTouch Then
                dataRow.Item(DashboardHouseFields.Settings_CO2High.ToString) = NULL_EMPTY_VAL
            End If

            dataRow.Item(DashboardHouseFields.Settings_humHigh.ToString) = Utilities.GetValueFromGridByName(objThisTable, "Alarmset_Advanced_HumidityHighLvl", 0, 0, Nothing)

            If dataRow.IsNull(DashboardHouseFields.Settings_humHigh.ToString) And modGlobals.config_set.TouchSet.AddDefaultValuesForTouch Then
                dataRow.Item(DashboardHouseFields.Settings_humHigh.ToString) = NULL_EMPTY_VAL
            End If

            dataRow.Item(DashboardHouseFields.Alarms_Silo1FeedAlarm.ToString) = Utilities.GetValueFromGridByName(objThisTable, "Alarmset_Advanced_Silo1LowFeedAlarm", 0, 0, Nothing)
            dataRow.Item(DashboardHouseFields.Alarms_Silo2FeedAlarm.ToString) = Utilities.GetValueFromGridByName(objThisTable, "Alarmset_Advanced_Silo2LowFeedAlarm", 0, 0, Nothing)
            dataRow.Item(DashboardHouseFields.Alarms_Silo3FeedAlarm.ToString) = Utilities.GetValueFromGridByName(objThisTable, "Alarmset_Advanced_Silo3LowFeedAlarm", 0, 0, Nothing)
            dataRow.Item(DashboardHouseFields.Alarms_Silo4FeedAlarm.ToString) = Utilities.GetValueFromGridByName(objThisTable, "Alarmset_Advanced_Silo4LowFeedAlarm", 0, 0, Nothing)

            ' Only the silo 1 value is tested, but all four silo fields are overwritten together.
            ' A non-null value for silos 2 to 4 is therefore replaced whenever silo 1 came back
            ' null.
            If dataRow.IsNull(DashboardHouseFields.Alarms_Silo1FeedAlarm.ToString) AndAlso modGlobals.config_set.TouchSet.AddDefaultValuesForTouch Then
                dataRow.Item(DashboardHouseFields.Alarms_Silo1FeedAlarm.ToString) = NULL_EMPTY_VAL
                dataRow.Item(DashboardHouseFields.Alarms_Silo2FeedAlarm.ToString) = NULL_EMPTY_VAL
                dataRow.Item(DashboardHouseFields.Alarms_Silo3FeedAlarm.ToString) = NULL_EMPTY_VAL
                dataRow.Item(DashboardHouseFields.Alarms_Silo4FeedAlarm.ToString) = NULL_EMPTY_VAL
            End If
        End If


    End Sub

    ''' <summary>
    ''' Chooses which pair of static pressure alarms to show from the program's ventilation setting.
    ''' </summary>
    Private Sub DashboardFillPressureAlarms(ByRef dataRow As DataRow, ByVal DashboardUnits As UnitsHolder)
        Dim objThisTable As New datagridTable

        If GetFullTableByClassType(GetType(StaticPressure_Precision), _
                                   objThisTable, _
                                   True, _
                                   True) IsNot Nothing Then
            ' Only YES_NO.Yes selects the tunnel-ventilation alarms; any other value falls through
            ' to the minimum-ventilation pair. No touch default is applied here.
            If m_objProgramConfigData.TunnelVentilation = YES_NO.Yes Then
                dataRow.Item(DashboardHouseFields.PSPA_PMINA.ToString) = Utilities.GetValueFromGridByName(objThisTable, "StaticPressure_TunnelVent_Low_Alarm", 0, 0, Nothing)
                dataRow.Item(DashboardHouseFields.PSPA_PMAXA.ToString) = Utilities.GetValueFromGridByName(objThisTable, "StaticPressure_TunnelVent_High_Alarm", 0, 0, Nothing)
            Else
                dataRow.Item(DashboardHouseFields.PSPA_PMINA.ToString) = Utilities.GetValueFromGridByName(objThisTable, "StaticPressure_MinimumVent_Low_Alarm", 0, 0, Nothing)
                dataRow.Item(DashboardHouseFields.PSPA_PMAXA.ToString) = Utilities.GetValueFromGridByName(objThisTable, "StaticPressure_MinimumVent_High_Alarm", 0, 0, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fill Current CO2 Treatment
    ''' </summary>
    ''' <param name="dataRow"></param>
    ''' <param name="DashboardUnits"></param>
    ''' <remarks></remarks>
    Private Sub DashboardFillCO2Treatment(ByRef dataRow As DataRow, ByVal DashboardUnits As UnitsHolder)
        ' Copies today's starting CO2 value from the CO2 treatment curve.
        Dim objThisTable As New datagridTable
        If GetFullTableByClassType(GetType(CO2Treatment), _
                                   objThisTable, _
                                   False, _
                                   True) IsNot Nothing Then

            Dim indexTodayRowByDay As Integer = FindTodayRowByDay(objThisTable, "CO2Treatment_Day")
            If indexTodayRowByDay <> -1 Then
                dataRow.Item(DashboardHouseFields.Settings_CO2Treatment.ToString) = objThisTable.Item(indexTodayRowByDay, "CO2Treatment_StartCo2")
            Else
                ' Unlike the humidity treatment, the fallback here ignores the touch
                ' default-values setting.
                dataRow.Item(DashboardHouseFields.Settings_CO2Treatment.ToString) = Utilities.DASHBOARD_NONE_STRING 'None
            End If
        End If
    End Sub


    ''' <summary>
    ''' Fill current Humidity Treatment
    ''' </summary>
    ''' <param name="dataRow"></param>
    ''' <param name="DashboardUnits"></param>
    ''' <remarks></remarks>
    Private Sub DashboardFillHumidityTreatment(ByRef dataRow As DataRow, ByVal DashboardUnits As UnitsHolder)
        ' Copies today's humidity target from the humidity treatment curve.
        Dim objThisTable As New datagridTable
        If GetFullTableByClassType(GetType(HumidityTreatment), _
                                   objThisTable, _
                                   False, _
                                   True) IsNot Nothing Then
            Dim indexTodayRowByDay As Integer = FindTodayRowByDay(objThisTable, "HumidityTreatment_Day")
            If indexTodayRowByDay <> -1 Then
                dataRow.Item(DashboardHouseFields.Settings_HumidityTreatment.ToString) = objThisTable.Item(indexTodayRowByDay, "HumidityTreatment_Target")
            Else
                ' When no curve row applies, the fallback depends on the touch setting:
                ' NULL_EMPTY_VAL when it is on, DASHBOARD_NONE_STRING when it is off.
                If modGlobals.config_set.TouchSet.AddDefaultValuesForTouch Then
                    dataRow.Item(DashboardHouseFields.Settings_HumidityTreatment.ToString) = NULL_EMPTY_VAL
                Else
                    dataRow.Item(DashboardHouseFields.Settings_HumidityTreatment.ToString) = Utilities.DASHBOARD_NONE_STRING
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fille the Birds Inventory to the Dashboard Table
    ''' </summary>
    ''' <param name="dataRow">a ref to the actual row in the DashBoard data table</param>
    ''' <param name="DashboardUnits">The general object that holds the units</param>
    ''' <remarks></remarks>
    Private Sub DashboardFillBirdsInventory(ByRef dataRow As DataRow, ByVal DashboardUnits As UnitsHolder)
        ' Reads birds placed and current bird count from row 2 of the inventory table, then
        ' derives the dead-bird count and the percentage still alive.
        Dim objThisTable As New datagridTable
        Dim BirdsPlaced As Integer
        Dim CurrentBirdsCount As Integer

        If GetFullTableByClassType(GetType(BirdInventory), _
                                   objThisTable, _
                                   True, _
                                   True) IsNot Nothing Then
            dataRow.Item(DashboardHouseFields.Settings_Placement.ToString) = objThisTable.Item(2, "bird_inventory_birds_placed")

            ' The table items are objects, and they are converted implicitly to Integer here.
            BirdsPlaced = objThisTable.Item(2, "bird_inventory_birds_placed")
            CurrentBirdsCount = objThisTable.Item(2, "bird_inventory_birdcount")
            ' Placed minus current gives the dead-bird count. For example, 20000 placed with 19500
            ' counted gives 500.
            dataRow.Item(DashboardHouseFields.Settings_DeadBirds.ToString) = BirdsPlaced - CurrentBirdsCount
            ' VB's / operator performs floating-point division, so 19500 / 20000 * 100 gives 97.5,
            ' and this value is stored in the Settings_Day field.
            dataRow.Item(DashboardHouseFields.Settings_Day.ToString) = CurrentBirdsCount / BirdsPlaced * 100 ' to calculate percent
        End If

    End Sub
#End Region

#Region " General Tables auxs Functions"

    ''' <summary>
    ''' Returns the index of the last row whose day is not past the growth day, or -1 if there is no
    ''' such row. It relies on rows being in ascending day order, because the scan stops at the
    ''' first day that is greater than m_intGrowthDay. A day of 0 also ends the scan, so rows after
    ''' it are never used. For example, days 1, 7, 14, 0 at growth day 20 return index 2.
    ''' </summary>
    Private Function FindTodayRowByDay(ByVal dtTable As datagridTable, ByVal dayColumnName As String) As Integer
        Dim index As Integer = -1
        For iRow As Integer = 0 To dtTable.TheDataTable.Rows.Count - 1
            Dim dayOfThisRow As Integer = dtTable.Item(iRow, dayColumnName)
            If dayOfThisRow > m_intGrowthDay Then
                Exit For
            ElseIf dayOfThisRow = 0 Then
                Exit For
            End If
            ' The index only advances after both stop checks pass, so a row that ends the scan is
            ' never itself returned.
            index = iRow
        Next
        Return index

    End Function

#End Region

End Class
