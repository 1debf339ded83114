''' <summary>
''' Holds the fixed key strings for the controller's fields. Each value is produced by NameOf from
''' its own identifier, so TemperatureCurve_Day equals "TemperatureCurve_Day". Renaming a constant
''' changes its value, and any data saved or matched under the old text will stop matching. Public
''' Const values are copied into the compiled code of every assembly that uses them, so an edit here
''' only reaches another assembly after that assembly is rebuilt. Being Const also lets the keys be
''' used as attribute arguments, which a ReadOnly field could not be.
''' </summary>
Public Class AC2000_MDT
#Region "Temperature curve"
    ''' <summary>Temperature curve day</summary>
    Public Const TemperatureCurve_Day As String = NameOf(TemperatureCurve_Day)
    ''' <summary>Temperature curve target temperature</summary>
    Public Const TemperatureCurve_Target As String = NameOf(TemperatureCurve_Target)
    ''' <summary>Temperature curve radiation temperature</summary>
    Public Const TemperatureCurve_Heat As String = NameOf(TemperatureCurve_Heat)
    ''' <summary>Temperature curve tunnel temperature</summary>
    Public Const TemperatureCurve_Tunnel As String = NameOf(TemperatureCurve_Tunnel)
#End Region

#Region "Level and Fan on/off DeviceSpecPropNames"
    ''' <summary>
    ''' NameOf keeps the exact letters and casing of the declaration, so this key is
    ''' "min_max_level_bd_Day" in lower and mixed case. A case-sensitive string comparison must use
    ''' the constant rather than retyped text.
    ''' </summary>
    Public Const min_max_level_bd_Day As String = NameOf(min_max_level_bd_Day)
    ''' <summary>minimum level number</summary>
    Public Const min_max_level_bd_min As String = NameOf(min_max_level_bd_min)
    ''' <summary>maximum level number</summary>
    Public Const min_max_level_bd_max As String = NameOf(min_max_level_bd_max)
#End Region

#Region "Feeding"
    ''' <summary>
    ''' VB identifiers are case-insensitive, so no two constants in this class can differ only by
    ''' case. Adding one that does is a compile error. Two keys can still differ only by case from a
    ''' string seen elsewhere.
    ''' </summary>
    Public Const Feeding_Index As String = NameOf(Feeding_Index)
    ''' <summary>
    ''' All five keys in this group begin with "Feeding_". A StartsWith("Feeding_") test picks up
    ''' exactly these and none of the Feed_ or FeedCycle_ keys. A StartsWith("Feed") test would also
    ''' pick up Feed_, FeedCycle_ and FeedInventory_.
    ''' </summary>
    Public Const Feeding_FromTime As String = NameOf(Feeding_FromTime)
    Public Const Feeding_ToTime As String = NameOf(Feeding_ToTime)
    ''' <summary>
    ''' Feeding_QTBird and Feeding_QTAnimal share every character up to "QT". Only a full string
    ''' comparison tells them apart, not a prefix test.
    ''' </summary>
    Public Const Feeding_QTBird As String = NameOf(Feeding_QTBird)
    Public Const Feeding_QTAnimal As String = NameOf(Feeding_QTAnimal)
#End Region

#Region "Temp Drop and CO2 Release Compensation"


    ''' <summary>How many pulses to add when temperature goes below target</summary>
    Public Const Pulse_Counter As String = NameOf(Pulse_Counter)
#End Region

#Region "Feed Cycles"
    ''' <summary>
    ''' "Feed_" is a prefix of Feed_Time and Feed_Feed only. In FeedCycle_Num the character after
    ''' "Feed" is "C", not an underscore, so that key stays outside this group.
    ''' </summary>
    Public Const Feed_Time As String = NameOf(Feed_Time)

    ''' <summary>
    ''' The field part repeats the group word, giving "Feed_Feed". Splitting on the first underscore
    ''' yields "Feed" and "Feed", so the two halves cannot be told apart by their text.
    ''' </summary>
    Public Const Feed_Feed As String = NameOf(Feed_Feed)
#End Region

#Region "Water Cycles"
    ''' <summary>
    ''' The letter after the underscore is lower case here, giving "Water_water". An ordinal
    ''' comparison with "Water_Water" fails, while StringComparison.OrdinalIgnoreCase finds them
    ''' equal.
    ''' </summary>
    Public Const Water_water As String = NameOf(Water_water)
    ''' <summary>
    ''' "Water_count" also keeps a lower-case field part, unlike most keys in this class, where the
    ''' part after the prefix starts with a capital.
    ''' </summary>
    Public Const Water_count As String = NameOf(Water_count)
#End Region

#Region "Feed Cycles Status"
    ''' <summary>Fed Cycle Number</summary>
    Public Const FeedCycle_Num As String = NameOf(FeedCycle_Num)
    'On/Off
    Public Const FeedCycle_Status As String = NameOf(FeedCycle_Status)
#End Region

#Region "Foggers"
    ''' <summary>
    ''' The tails FromTime and ToTime also appear in the Feeding_ and LightForFeedDays_ keys. A test
    ''' on the tail alone, such as EndsWith("_FromTime"), matches three keys, one from each group.
    ''' </summary>
    Public Const Foggers_FromTime As String = NameOf(Foggers_FromTime)
    Public Const Foggers_ToTime As String = NameOf(Foggers_ToTime)
    ''' <summary>
    ''' The value is the full text "Foggers_TargetDiff". The prefix and the field part are one
    ''' string, with no separator other than the underscore.
    ''' </summary>
    Public Const Foggers_TargetDiff As String = NameOf(Foggers_TargetDiff)
    ''' <summary>
    ''' This key holds three underscores. Code that splits a key on "_" and expects a group part and
    ''' a single field part gets "Foggers", "Pad", "To" and "RH" instead.
    ''' </summary>
    Public Const Foggers_Pad_To_RH As String = NameOf(Foggers_Pad_To_RH)
    Public Const Foggers_Pad_P_On As String = NameOf(Foggers_Pad_P_On)
    ''' <summary>
    ''' The suffixes "_P_On" and "_P_OFF" differ in case as declared. The key strings keep that
    ''' difference, for example "Foggers_Pad_P_OFF".
    ''' </summary>
    Public Const Foggers_Pad_P_OFF As String = NameOf(Foggers_Pad_P_OFF)
#End Region

#Region "Humidity and CO2"
    ''' <summary>
    ''' Both keys in this group contain "CO2" in their prefix. Contains("CO2") is therefore true for
    ''' HumidityAndCO2_Humidity_Target as well as for HumidityAndCO2_Humidity_CO2, and it cannot
    ''' single out one field.
    ''' </summary>
    Public Const HumidityAndCO2_Humidity_Target As String = NameOf(HumidityAndCO2_Humidity_Target)
    Public Const HumidityAndCO2_Humidity_CO2 As String = NameOf(HumidityAndCO2_Humidity_CO2)
#End Region

#Region "Static Pressure"
    ''' <summary>
    ''' The low and high outside-temperature keys differ in more than Low and High. Replacing "High"
    ''' with "Low" in "StaticPressure_OutTemp_High" gives "StaticPressure_OutTemp_Low", which is not
    ''' this key's text "StaticPressure_OutTempt_Low".
    ''' </summary>
    Public Const StaticPressure_OutTempt_Low As String = NameOf(StaticPressure_OutTempt_Low)
    Public Const StaticPressure_Press_Low_Temp As String = NameOf(StaticPressure_Press_Low_Temp)
    Public Const StaticPressure_OutTemp_High As String = NameOf(StaticPressure_OutTemp_High)
    ''' <summary>
    ''' For the pressure pair, replacing "High" with "Low" in "StaticPressure_Press_High_Temp" gives
    ''' "StaticPressure_Press_Low_Temp", which is the text of the constant two lines up.
    ''' </summary>
    Public Const StaticPressure_Press_High_Temp As String = NameOf(StaticPressure_Press_High_Temp)
    ''' <summary>
    ''' The hysteresis key has no Low or High partner. The alarm pair below follows the same
    ''' Low_/High_ layout as the pressure pair above it.
    ''' </summary>
    Public Const StaticPressure_Hysteresis As String = NameOf(StaticPressure_Hysteresis)
    Public Const StaticPressure_Low_Alarm As String = NameOf(StaticPressure_Low_Alarm)
    Public Const StaticPressure_High_Alarm As String = NameOf(StaticPressure_High_Alarm)
#End Region

#Region "Level Configuration"
    ''' <summary>
    ''' Every key in this group starts with "LevelCompleteInfo_". The level-number key is one field
    ''' among them, not a prefix that other keys extend.
    ''' </summary>
    Public Const LevelCompleteInfo_LevelNumber As String = NameOf(LevelCompleteInfo_LevelNumber)
    ''' <summary>
    ''' The field part "FanDevice_Template" contains its own underscore. The value is the single
    ''' string "LevelCompleteInfo_FanDevice_Template", and no other key in this class holds the
    ''' FanDevice text.
    ''' </summary>
    Public Const LevelCompleteInfo_FanDevice_Template As String = NameOf(LevelCompleteInfo_FanDevice_Template)
    Public Const LevelCompleteInfo_On As String = NameOf(LevelCompleteInfo_On)
    Public Const LevelCompleteInfo_Off As String = NameOf(LevelCompleteInfo_Off)
    ''' <summary>
    ''' The index follows an underscore. "LevelCompleteInfo_VentSpeed_" &amp; 1 gives the text of
    ''' this constant, while the same expression with 3 gives a string that no key here matches.
    ''' </summary>
    Public Const LevelCompleteInfo_VentSpeed_1 As String = NameOf(LevelCompleteInfo_VentSpeed_1)
    Public Const LevelCompleteInfo_VentSpeed_2 As String = NameOf(LevelCompleteInfo_VentSpeed_2)
    Public Const LevelCompleteInfo_Diff As String = NameOf(LevelCompleteInfo_Diff)
    ''' <summary>
    ''' The curtain keys run from _1 to _5 with an underscore before the digit. Setup_Curtain1Open
    ''' and the keys after it put the digit straight after "Curtain" with no underscore, so one
    ''' pattern cannot build both sets.
    ''' </summary>
    Public Const LevelCompleteInfo_Curtain_1 As String = NameOf(LevelCompleteInfo_Curtain_1)
    Public Const LevelCompleteInfo_Curtain_2 As String = NameOf(LevelCompleteInfo_Curtain_2)
    Public Const LevelCompleteInfo_Curtain_3 As String = NameOf(LevelCompleteInfo_Curtain_3)
    Public Const LevelCompleteInfo_Curtain_4 As String = NameOf(LevelCompleteInfo_Curtain_4)
    Public Const LevelCompleteInfo_Curtain_5 As String = NameOf(LevelCompleteInfo_Curtain_5)
#End Region

#Region "Cooling"
    ''' <summary>
    ''' These keys share their tails (Pad_To_RH, P_On, P_OFF) with the Foggers keys. Only the group
    ''' prefix keeps the names and the strings distinct, and dropping it would make two declarations
    ''' collide.
    ''' </summary>
    Public Const Cool_Pad_TunnelDiff As String = NameOf(Cool_Pad_TunnelDiff)
    ''' <summary>
    ''' Cool_Pad_To_RH and Foggers_Pad_To_RH end in the same eight characters. Only the text before
    ''' "_Pad" separates them.
    ''' </summary>
    Public Const Cool_Pad_To_RH As String = NameOf(Cool_Pad_To_RH)
    ''' <summary>
    ''' "start" and "end" are lower case here, so the values are "Cool_Pad_start" and
    ''' "Cool_Pad_end". An ordinal match against "Cool_Pad_Start" fails.
    ''' </summary>
    Public Const Cool_Pad_start As String = NameOf(Cool_Pad_start)
    Public Const Cool_Pad_end As String = NameOf(Cool_Pad_end)
    ''' <summary>
    ''' This key and the next one are the Cool_ counterparts of Foggers_Pad_P_On and
    ''' Foggers_Pad_P_OFF, and they keep the same casing of On and OFF.
    ''' </summary>
    Public Const Cool_Pad_P_On As String = NameOf(Cool_Pad_P_On)
    Public Const Cool_Pad_P_OFF As String = NameOf(Cool_Pad_P_OFF)
#End Region


#Region "extra systems"
    ''' <summary>
    ''' The prefix "extra_systems_" is lower case and holds an underscore of its own. Splitting on
    ''' the first underscore gives "extra" and "systems_SystemNumber", not the group and the field.
    ''' </summary>
    Public Const extra_systems_SystemNumber As String = NameOf(extra_systems_SystemNumber)
    Public Const extra_systems_Start_Time As String = NameOf(extra_systems_Start_Time)
    ''' <summary>
    ''' The start key is "extra_systems_Start_Time" with a capital T, while this key is
    ''' "extra_systems_End_time" with a small t. Building one from the other by swapping Start for
    ''' End does not give this text.
    ''' </summary>
    Public Const extra_systems_End_time As String = NameOf(extra_systems_End_time)
    Public Const extra_systems_From_Temp As String = NameOf(extra_systems_From_Temp)
    Public Const extra_systems_To_Temp As String = NameOf(extra_systems_To_Temp)
    ''' <summary>
    ''' On_Sec and Off_Sec differ by one letter. "extra_systems_On" is not a prefix of the Off key,
    ''' so StartsWith tests keep them apart.
    ''' </summary>
    Public Const extra_systems_On_Sec As String = NameOf(extra_systems_On_Sec)
    Public Const extra_systems_Off_Sec As String = NameOf(extra_systems_Off_Sec)
    ''' <summary>
    ''' The sensor key closes this group. Each extra_systems_ key is a separate constant with no
    ''' index, so a second system cannot be told apart by key text alone.
    ''' </summary>
    Public Const extra_systems_Sensor As String = NameOf(extra_systems_Sensor)
#End Region

#Region "Flock"
    ''' <summary>
    ''' The Flock and Herd groups mirror each other. Replace("Flock", "Herd") turns "Flock_FlockNum"
    ''' into "Herd_HerdNum" and "Flock_NewFlock" into "Herd_NewHerd", both of which match the
    ''' constants below.
    ''' </summary>
    Public Const Flock_FlockNum As String = NameOf(Flock_FlockNum)
    Public Const Flock_NewFlock As String = NameOf(Flock_NewFlock)
#End Region

#Region "Herd"
    ''' <summary>
    ''' These two keys are the exact Herd mirror of the Flock keys above. Adding a field to one
    ''' group without the other breaks that one-to-one replacement.
    ''' </summary>
    Public Const Herd_HerdNum As String = NameOf(Herd_HerdNum)
    Public Const Herd_NewHerd As String = NameOf(Herd_NewHerd)
#End Region

#Region "Flock Inventory"
    ''' <summary>
    ''' The region is titled Flock Inventory, but every key in it starts with "bird_inventory_". A
    ''' search for "Flock" does not find them, because the key text is all that code ever sees.
    ''' </summary>
    Public Const bird_inventory_birds_placed As String = NameOf(bird_inventory_birds_placed)
    ''' <summary>
    ''' Dead and culled birds each have an _update and a _daily key. "bird_inventory_deadbirds_"
    ''' &amp; "daily" rebuilds the next constant, and the culledbirds pair follows the same form.
    ''' </summary>
    Public Const bird_inventory_deadbirds_update As String = NameOf(bird_inventory_deadbirds_update)
    Public Const bird_inventory_deadbirds_daily As String = NameOf(bird_inventory_deadbirds_daily)
    Public Const bird_inventory_culledbirds_update As String = NameOf(bird_inventory_culledbirds_update)
    Public Const bird_inventory_culledbirds_daily As String = NameOf(bird_inventory_culledbirds_daily)
    Public Const bird_inventory_birdcount As String = NameOf(bird_inventory_birdcount)
    ''' <summary>
    ''' The value is "bird_inventory_empty". The word is part of the key text, not an empty string,
    ''' so a test with String.IsNullOrEmpty on the key is always false.
    ''' </summary>
    Public Const bird_inventory_empty As String = NameOf(bird_inventory_empty)
#End Region

#Region "Growth Day Transition"
    'rc_GROWTHDAY_TRNS_TIME
    Public Const TimeGrowthDay_Time As String = NameOf(TimeGrowthDay_Time)
    'ot_time_old_gd
    Public Const TimeGrowthDay_GrowthDay As String = NameOf(TimeGrowthDay_GrowthDay)
    'ac_age_old_day
    Public Const TimeGrowthDay_DayOfCycle As String = NameOf(TimeGrowthDay_DayOfCycle)
#End Region

#Region "Eggs Daily"
    ''' <summary>
    ''' "Eggs_Add" is a prefix of "Eggs_AddHatching", so StartsWith("Eggs_Add") matches both keys.
    ''' Only a full-string comparison picks out this one.
    ''' </summary>
    Public Const Eggs_Add As String = NameOf(Eggs_Add)
    Public Const Eggs_Daily As String = NameOf(Eggs_Daily)  'Not used yet

    ''' <summary>
    ''' The hatching keys append "Hatching" to the two keys above. "Eggs_Daily" &amp; "Hatching"
    ''' gives the text of Eggs_DailyHatching.
    ''' </summary>
    Public Const Eggs_AddHatching As String = NameOf(Eggs_AddHatching)
    Public Const Eggs_DailyHatching As String = NameOf(Eggs_DailyHatching)  'Not used yet
#End Region

#Region "History"
    ''' <summary>
    ''' The temperature history group carries its own GrowthDay key, "HistoryTemp_GrowthDay", next
    ''' to its three value keys.
    ''' </summary>
    Public Const HistoryTemp_GrowthDay As String = NameOf(HistoryTemp_GrowthDay)
    ''' <summary>
    ''' This group spells out Minimum, Average and Maximum. The HistoryHumidityCO2_ keys below use
    ''' Min, Avg and Max, so a tail written for one group does not match the other.
    ''' </summary>
    Public Const HistoryTemp_MinimumValue As String = NameOf(HistoryTemp_MinimumValue)
    Public Const HistoryTemp_AverageValue As String = NameOf(HistoryTemp_AverageValue)
    Public Const HistoryTemp_MaximumValue As String = NameOf(HistoryTemp_MaximumValue)

    ''' <summary>
    ''' Unlike the neighbouring HistoryHum_ keys, this value is "History_GrowthDay". Matching on the
    ''' "HistoryHum_" prefix will not pick it up.
    ''' </summary>
    Public Const History_GrowthDay As String = NameOf(History_GrowthDay)
    Public Const HistoryHum_MinimumValue As String = NameOf(HistoryHum_MinimumValue)
    Public Const HistoryHum_AverageValue As String = NameOf(HistoryHum_AverageValue)
    Public Const HistoryHum_MaximumValue As String = NameOf(HistoryHum_MaximumValue)

    ''' <summary>
    ''' The CO2 history group has no GrowthDay key with its own prefix. Its three keys use the same
    ''' Minimum/Average/Maximum tails as HistoryTemp_, so Replace("Temp", "CO2") maps those three
    ''' across.
    ''' </summary>
    Public Const HistoryCO2_MinimumValue As String = NameOf(HistoryCO2_MinimumValue)
    Public Const HistoryCO2_AverageValue As String = NameOf(HistoryCO2_AverageValue)
    Public Const HistoryCO2_MaximumValue As String = NameOf(HistoryCO2_MaximumValue)

    ''' <summary>
    ''' "HistoryHum_" is not a prefix of "HistoryHumidityCO2_GrowthDay", because the character after
    ''' "HistoryHum" is "i". StartsWith("HistoryHum") without the underscore matches both groups.
    ''' </summary>
    Public Const HistoryHumidityCO2_GrowthDay As String = NameOf(HistoryHumidityCO2_GrowthDay)
    Public Const HistoryHumidityCO2_HumidityMin As String = NameOf(HistoryHumidityCO2_HumidityMin)
    Public Const HistoryHumidityCO2_HumidityAvg As String = NameOf(HistoryHumidityCO2_HumidityAvg)
    Public Const HistoryHumidityCO2_HumidityMax As String = NameOf(HistoryHumidityCO2_HumidityMax)

    ''' <summary>
    ''' Humidity and CO2 values share one prefix here, so only the start of the tail ("Humidity" or
    ''' "CO2") tells the two series apart.
    ''' </summary>
    Public Const HistoryHumidityCO2_CO2Min As String = NameOf(HistoryHumidityCO2_CO2Min)
    Public Const HistoryHumidityCO2_CO2Avg As String = NameOf(HistoryHumidityCO2_CO2Avg)
    Public Const HistoryHumidityCO2_CO2Max As String = NameOf(HistoryHumidityCO2_CO2Max)

    ''' <summary>
    ''' Each silo has its own counter and reads pair, with the silo number fixed in the name. There
    ''' is no indexed form, so a further silo needs its own constants.
    ''' </summary>
    Public Const NewLast100Weights_CounterSilo1 As String = NameOf(NewLast100Weights_CounterSilo1)
    ''' <summary>
    ''' The digits in "NewLast100Weights" and "Silo1" are literal text.
    ''' "NewLast100Weights_ReadsSilo" &amp; 2 gives the text of the constant two lines down.
    ''' </summary>
    Public Const NewLast100Weights_ReadsSilo1 As String = NameOf(NewLast100Weights_ReadsSilo1)
    Public Const NewLast100Weights_CounterSilo2 As String = NameOf(NewLast100Weights_CounterSilo2)
    Public Const NewLast100Weights_ReadsSilo2 As String = NameOf(NewLast100Weights_ReadsSilo2)

    ''' <summary>
    ''' The four alarm history keys share "HistoryAlarms_". The tail "Day" here is distinct from
    ''' GrowthDay, and EndsWith("_Day") also matches TemperatureCurve_Day and the other bare _Day
    ''' keys.
    ''' </summary>
    Public Const HistoryAlarms_Num As String = NameOf(HistoryAlarms_Num)
    Public Const HistoryAlarms_Day As String = NameOf(HistoryAlarms_Day)
    Public Const HistoryAlarms_Time As String = NameOf(HistoryAlarms_Time)
    Public Const HistoryAlarms_Alarm As String = NameOf(HistoryAlarms_Alarm)

    ''' <summary>
    ''' "HistoryEggs_Hatches" is a prefix of "HistoryEggs_HatchesAcc", so
    ''' StartsWith("HistoryEggs_Hatches") matches both keys, and the same holds for Eggs against
    ''' Eggs_Acc only if the underscore is left out.
    ''' </summary>
    Public Const HistoryEggs_Day As String = NameOf(HistoryEggs_Day)
    Public Const HistoryEggs_Eggs As String = NameOf(HistoryEggs_Eggs)
    Public Const HistoryEggs_Acc As String = NameOf(HistoryEggs_Acc)
    Public Const HistoryEggs_Hatches As String = NameOf(HistoryEggs_Hatches)
    Public Const HistoryEggs_HatchesAcc As String = NameOf(HistoryEggs_HatchesAcc)

    ''' <summary>
    ''' The seven overall scale keys have no numbered twin for Avg. Appending 1 to
    ''' "HistoryScales_Avg" gives "HistoryScales_Avg1", which is no key here. The per-scale average
    ''' uses Scale1 or Scale2 instead.
    ''' </summary>
    Public Const HistoryScales_GrowthDay As String = NameOf(HistoryScales_GrowthDay)
    Public Const HistoryScales_Avg As String = NameOf(HistoryScales_Avg)
    Public Const HistoryScales_Count As String = NameOf(HistoryScales_Count)
    Public Const HistoryScales_SD As String = NameOf(HistoryScales_SD)
    Public Const HistoryScales_Uniformity As String = NameOf(HistoryScales_Uniformity)
    Public Const HistoryScales_CV As String = NameOf(HistoryScales_CV)
    Public Const HistoryScales_DailyGain As String = NameOf(HistoryScales_DailyGain)
    ''' <summary>
    ''' From here each per-scale key is the overall tail with the scale number appended, except
    ''' Scale1, which stands where Avg stands in the overall set.
    ''' </summary>
    Public Const HistoryScales_Scale1 As String = NameOf(HistoryScales_Scale1)
    Public Const HistoryScales_Count1 As String = NameOf(HistoryScales_Count1)
    Public Const HistoryScales_SD1 As String = NameOf(HistoryScales_SD1)
    Public Const HistoryScales_Uniformity1 As String = NameOf(HistoryScales_Uniformity1)
    Public Const HistoryScales_CV1 As String = NameOf(HistoryScales_CV1)
    Public Const HistoryScales_DailyGain1 As String = NameOf(HistoryScales_DailyGain1)
    ''' <summary>
    ''' The second scale repeats the first scale's six keys with 2 in place of 1. Replace("1", "2")
    ''' on any key from Scale1 to DailyGain1 gives its counterpart.
    ''' </summary>
    Public Const HistoryScales_Scale2 As String = NameOf(HistoryScales_Scale2)
    Public Const HistoryScales_Count2 As String = NameOf(HistoryScales_Count2)
    Public Const HistoryScales_SD2 As String = NameOf(HistoryScales_SD2)
    Public Const HistoryScales_Uniformity2 As String = NameOf(HistoryScales_Uniformity2)
    Public Const HistoryScales_CV2 As String = NameOf(HistoryScales_CV2)
    Public Const HistoryScales_DailyGain2 As String = NameOf(HistoryScales_DailyGain2)

    ''' <summary>
    ''' The feed and water history groups share the tails GrowthDay, Daily, Accumulated and Diff.
    ''' Replace("Feed", "Water") on "HistoryFeed_Daily" gives "HistoryWater_Daily", and it works the
    ''' same way for the other three.
    ''' </summary>
    Public Const HistoryFeed_GrowthDay As String = NameOf(HistoryFeed_GrowthDay)
    Public Const HistoryFeed_Daily As String = NameOf(HistoryFeed_Daily)
    Public Const HistoryFeed_Accumulated As String = NameOf(HistoryFeed_Accumulated)
    Public Const HistoryFeed_Diff As String = NameOf(HistoryFeed_Diff)

    Public Const HistoryWater_GrowthDay As String = NameOf(HistoryWater_GrowthDay)
    Public Const HistoryWater_Daily As String = NameOf(HistoryWater_Daily)
    Public Const HistoryWater_Accumulated As String = NameOf(HistoryWater_Accumulated)
    Public Const HistoryWater_Diff As String = NameOf(HistoryWater_Diff)

    ''' <summary>
    ''' The heater history group has just a GrowthDay key and a device key, with no daily or
    ''' accumulated values like the feed and water groups.
    ''' </summary>
    Public Const HistoryHeaters_GrowthDay As String = NameOf(HistoryHeaters_GrowthDay)
    Public Const HistoryHeaters_HeaterDevice As String = NameOf(HistoryHeaters_HeaterDevice)

    ''' <summary>
    ''' The mortality keys write the accumulated marker as "ACC" in capitals, while FemaleAcc and
    ''' MaleAcc below write "Acc". An ordinal match must keep each casing as declared.
    ''' </summary>
    Public Const HistoryMortality_GrowthDay As String = NameOf(HistoryMortality_GrowthDay)
    Public Const HistoryMortality_MortalityToday As String = NameOf(HistoryMortality_MortalityToday)
    ''' <summary>
    ''' Appending "Percent" to a count key gives its percent key. For example,
    ''' "HistoryMortality_MortalityToday" &amp; "Percent" gives this constant, and the same holds
    ''' for MortalityACC, Culled, CulledACC, TotalToday and TotalACC.
    ''' </summary>
    Public Const HistoryMortality_MortalityTodayPercent As String = NameOf(HistoryMortality_MortalityTodayPercent)
    Public Const HistoryMortality_MortalityACC As String = NameOf(HistoryMortality_MortalityACC)
    Public Const HistoryMortality_MortalityACCPercent As String = NameOf(HistoryMortality_MortalityACCPercent)
    ''' <summary>
    ''' The culled count has no "Today" in its name, unlike MortalityToday and TotalToday. Replacing
    ''' "Mortality" with "Culled" in "HistoryMortality_MortalityToday" gives
    ''' "HistoryMortality_CulledToday", which is not a key here.
    ''' </summary>
    Public Const HistoryMortality_Culled As String = NameOf(HistoryMortality_Culled)
    Public Const HistoryMortality_CulledPercent As String = NameOf(HistoryMortality_CulledPercent)
    Public Const HistoryMortality_CulledACC As String = NameOf(HistoryMortality_CulledACC)
    Public Const HistoryMortality_CulledACCPercent As String = NameOf(HistoryMortality_CulledACCPercent)
    Public Const HistoryMortality_TotalToday As String = NameOf(HistoryMortality_TotalToday)
    Public Const HistoryMortality_TotalTodayPercent As String = NameOf(HistoryMortality_TotalTodayPercent)
    Public Const HistoryMortality_TotalACC As String = NameOf(HistoryMortality_TotalACC)
    Public Const HistoryMortality_TotalACCPercent As String = NameOf(HistoryMortality_TotalACCPercent)
    ''' <summary>
    ''' The female and male keys have no Percent partner. Because "Male" is a substring of "Female",
    ''' Contains("Male") matches all four of these keys, while StartsWith("HistoryMortality_Male")
    ''' matches only the two male ones.
    ''' </summary>
    Public Const HistoryMortality_Female As String = NameOf(HistoryMortality_Female)
    Public Const HistoryMortality_FemaleAcc As String = NameOf(HistoryMortality_FemaleAcc)
    Public Const HistoryMortality_Male As String = NameOf(HistoryMortality_Male)
    Public Const HistoryMortality_MaleAcc As String = NameOf(HistoryMortality_MaleAcc)


    ''' <summary>
    ''' The hour key and the four value keys all start with "HistoryLast24_". The digits 24 are part
    ''' of the prefix text.
    ''' </summary>
    Public Const HistoryLast24_Hour As String = NameOf(HistoryLast24_Hour)
    Public Const HistoryLast24_Temp As String = NameOf(HistoryLast24_Temp)
    Public Const HistoryLast24_Humidity As String = NameOf(HistoryLast24_Humidity)
    Public Const HistoryLast24_Water As String = NameOf(HistoryLast24_Water)
    Public Const HistoryLast24_Feed As String = NameOf(HistoryLast24_Feed)
#End Region

#Region "Wind Chill Per Level"
    ''' <summary>
    ''' These keys carry no group prefix, so each value is the bare name, for example "Fan3" or
    ''' "RH_Effect". A later key with the same bare name cannot be added to this class, even in
    ''' another region.
    ''' </summary>
    Public Const At_Time As String = NameOf(At_Time)
    ''' <summary>
    ''' "Alarm_Test_Duration" starts with "Alarm_", while AlarmReset_Reset starts with
    ''' "AlarmReset_". StartsWith("Alarm") matches both, but StartsWith("Alarm_") matches only this
    ''' one.
    ''' </summary>
    Public Const Alarm_Test_Duration As String = NameOf(Alarm_Test_Duration)
    Public Const Enable_Wind_Chill As String = NameOf(Enable_Wind_Chill)
    Public Const Cross_Section As String = NameOf(Cross_Section)
    ''' <summary>
    ''' The fan keys run from Fan1 to Fan12 with no separator before the number. "Fan" &amp; n gives
    ''' the key for n from 1 to 12, and StartsWith("Fan1") matches Fan1, Fan10, Fan11 and Fan12.
    ''' </summary>
    Public Const Fan1 As String = NameOf(Fan1)
    Public Const Fan2 As String = NameOf(Fan2)
    Public Const Fan3 As String = NameOf(Fan3)
    Public Const Fan4 As String = NameOf(Fan4)
    Public Const Fan5 As String = NameOf(Fan5)
    Public Const Fan6 As String = NameOf(Fan6)
    Public Const Fan7 As String = NameOf(Fan7)
    Public Const Fan8 As String = NameOf(Fan8)
    Public Const Fan9 As String = NameOf(Fan9)
    Public Const Fan10 As String = NameOf(Fan10)
    Public Const Fan11 As String = NameOf(Fan11)
    Public Const Fan12 As String = NameOf(Fan12)
    ''' <summary>
    ''' Wind_Chill_Limit shares the words Wind and Chill with Enable_Wind_Chill but starts
    ''' differently. Contains("Wind_Chill") matches both keys.
    ''' </summary>
    Public Const Wind_Chill_Limit As String = NameOf(Wind_Chill_Limit)
    Public Const RH_Effect As String = NameOf(RH_Effect)
#End Region

#Region "Male Female Curve"
    ''' <summary>
    ''' Day, Female and Male share the "MaleFemaleCurve_" prefix, so Contains("Male") is true for
    ''' all three of them.
    ''' </summary>
    Public Const MaleFemaleCurve_Day As String = NameOf(MaleFemaleCurve_Day)
    Public Const MaleFemaleCurve_Female As String = NameOf(MaleFemaleCurve_Female)
    Public Const MaleFemaleCurve_Male As String = NameOf(MaleFemaleCurve_Male)
#End Region

#Region "Feed Inventory"
    ''' <summary>
    ''' Both inventory keys contain "Feed" twice, once in the prefix and once in the field part, as
    ''' in "FeedInventory_Feed_Supply".
    ''' </summary>
    Public Const FeedInventory_Feed_Supply As String = NameOf(FeedInventory_Feed_Supply)
    Public Const FeedInventory_Feed_Inventory As String = NameOf(FeedInventory_Feed_Inventory)
#End Region

#Region "AlarmReset"
    ''' <summary>
    ''' The value is "AlarmReset_Reset". It is the only key in its group, and its prefix and field
    ''' part share the word Reset.
    ''' </summary>
    Public Const AlarmReset_Reset As String = NameOf(AlarmReset_Reset)
#End Region

#Region "System Variables"
    ''' <summary>
    ''' The trailing comments list other names, but the key is always the constant's own name. For
    ''' example, SysVar_TargetTempHyst gives "SysVar_TargetTempHyst", not the text in its comment.
    ''' Changing a trailing comment changes nothing, while changing the identifier changes the key.
    ''' </summary>
    Public Const SysVar_TargetTempHyst As String = NameOf(SysVar_TargetTempHyst) 'sv_target_temp_hyst
    Public Const SysVar_VentLvlIncTimeDelay As String = NameOf(SysVar_VentLvlIncTimeDelay) 'sv_vent_lvl_inc_time_delay
    Public Const SysVar_VentLvlDecTimeDelay As String = NameOf(SysVar_VentLvlDecTimeDelay) 'sv_vent_lvl_dec_time_delay
    Public Const SysVar_MaxVentLevelBelowCoolTemp As String = NameOf(SysVar_MaxVentLevelBelowCoolTemp) 'sv_max_vent_level_below_cool_temp
    Public Const SysVar_TunnelModeExitAmntAboveTgt As String = NameOf(SysVar_TunnelModeExitAmntAboveTgt) 'sv_tunnel_mode_exit_amnt_above_tgt
    Public Const SysVar_OutTempAsDiffAbove As String = NameOf(SysVar_OutTempAsDiffAbove) 'sv_out_temp_as_diff_above
    Public Const SysVar_HighTempAlarmAntAboveTgt As String = NameOf(SysVar_HighTempAlarmAntAboveTgt) 'sv_high_temp_alarm_amnt_above_tgt
    Public Const SysVar_LowLvlHeatHyst As String = NameOf(SysVar_LowLvlHeatHyst) 'sv_low_lvl_heat_hyst
    Public Const SysVar_HighLvlHeatHyst As String = NameOf(SysVar_HighLvlHeatHyst) 'sv_high_lvl_heat_hyst
    Public Const SysVar_RadiantHeatIgnitionTime As String = NameOf(SysVar_RadiantHeatIgnitionTime) 'sv_radiant_heat_ignition_time
    Public Const SysVar_LowTempAlarmAmntBelowHeat As String = NameOf(SysVar_LowTempAlarmAmntBelowHeat) 'sv_low_temp_alarm_amnt_below_heat
    Public Const SysVar_CoolingHyst As String = NameOf(SysVar_CoolingHyst) 'sv_cooling_hyst
    Public Const SysVar_HumidityCO2TreatmentMainDelay As String = NameOf(SysVar_HumidityCO2TreatmentMainDelay) 'sv_humidity_co2_treatment_main_delay
    Public Const SysVar_ZonesTempDiffRecirctulation As String = NameOf(SysVar_ZonesTempDiffRecirctulation) 'sv_zones_temp_diff_recirctulation
    Public Const SysVar_CurtainCalibrationTimesDay As String = NameOf(SysVar_CurtainCalibrationTimesDay) 'sv_curtain_calibration_times_day
    Public Const SysVar_DelayTimeReturningFromAlarmReset As String = NameOf(SysVar_DelayTimeReturningFromAlarmReset) 'sv_delay_time_returning_from_alarm_reset
    ''' <summary>
    ''' The zero and max voltage keys pair up. Replace("Zero", "Max") turns this key into the next
    ''' one, and the same swap maps the light-intensity pair further down.
    ''' </summary>
    Public Const SysVar_OutputVoltAtZeroVariableSpeedPower As String = NameOf(SysVar_OutputVoltAtZeroVariableSpeedPower) 'sv_output_volt_at_zero_variable_speed_power
    Public Const SysVar_OutputVoltAtMaxVariableSpeedPower As String = NameOf(SysVar_OutputVoltAtMaxVariableSpeedPower) 'sv_output_volt_at_max_variable_speed_power
    Public Const SysVar_WindDirectionAvgPeriod As String = NameOf(SysVar_WindDirectionAvgPeriod) 'sv_wind_direction_avg_period
    Public Const SysVar_OutputVoltAtZeroLightIntensity As String = NameOf(SysVar_OutputVoltAtZeroLightIntensity) 'sv_output_volt_at_zero_light_intensity
    Public Const SysVar_TunnelModeExitLockoutTime As String = NameOf(SysVar_TunnelModeExitLockoutTime) 'sv_tunnel_mode_exit_lockout_time
    Public Const SysVar_OutputVoltAtMaxLightIntensity As String = NameOf(SysVar_OutputVoltAtMaxLightIntensity) 'sv_output_volt_at_max_light_intensity
    Public Const SysVar_MinCurtainOpeningForGroupFansRun As String = NameOf(SysVar_MinCurtainOpeningForGroupFansRun) 'sv_min_curtain_opening_for_group_fans_run
    ''' <summary>
    ''' This key contains both "WindDirection" and "FeedOvertimeAlarm".
    ''' Contains("FeedOvertimeAlarm") matches it along with SysVar_FeedOvertimeAlarmDelay and
    ''' SysVar_EnableFeedShutoffFeedOvertimeAlarm, so a substring filter returns three keys.
    ''' </summary>
    Public Const SysVar_WindDirectionFeedOvertimeAlarmInputSelect As String = NameOf(SysVar_WindDirectionFeedOvertimeAlarmInputSelect) 'sv_wind_direction_feed_overtime_alarm_input_select
    Public Const SysVar_FeedOvertimeAlarmDelay As String = NameOf(SysVar_FeedOvertimeAlarmDelay) 'sv_feed_overtime_alarm_delay
    Public Const SysVar_AlarmRelayOutputDelay As String = NameOf(SysVar_AlarmRelayOutputDelay) 'sv_alarm_relay_output_delay
    ''' <summary>
    ''' The key text is "SysVar_HumdiityCO2TreatmentDuration" letter for letter.
    ''' Contains("HumidityCO2Treatment") matches SysVar_HumidityCO2TreatmentMainDelay but not this
    ''' key, so any lookup must use the constant.
    ''' </summary>
    Public Const SysVar_HumdiityCO2TreatmentDuration As String = NameOf(SysVar_HumdiityCO2TreatmentDuration) 'sv_humdiity_co2_treatment_duration
    Public Const SysVar_PressureUnits As String = NameOf(SysVar_PressureUnits) 'sv_pressure_units
    Public Const SysVar_StaticPressureInterlock As String = NameOf(SysVar_StaticPressureInterlock) 'sv_static_pressure_interlock
    Public Const SysVar_MinimumLevelForLowStaticPressureAlarm As String = NameOf(SysVar_MinimumLevelForLowStaticPressureAlarm) 'sv_minimum_level_for_low_static_pressure_alarm
    Public Const SysVar_StaticPressureWindGustDelay As String = NameOf(SysVar_StaticPressureWindGustDelay) 'sv_static_pressure_wind_gust_delay
    Public Const SysVar_WaterOverflowAlarmQtyPerMin As String = NameOf(SysVar_WaterOverflowAlarmQtyPerMin) 'sv_water_overflow_alarm_qty_per_min
    Public Const SysVar_WaterShortageAlarmQtyPerHour As String = NameOf(SysVar_WaterShortageAlarmQtyPerHour) 'sv_water_shortage_alarm_qty_per_hour
    Public Const SysVar_WaterOverflowAlarmDelay As String = NameOf(SysVar_WaterOverflowAlarmDelay) 'sv_water_overflow_alarm_delay
    Public Const SysVar_WaterOverflowAlarmDuringDark As String = NameOf(SysVar_WaterOverflowAlarmDuringDark) 'sv_water_overflow_alarm_duringDark
    Public Const SysVar_HumidityTreatmentHeaterUseLimit As String = NameOf(SysVar_HumidityTreatmentHeaterUseLimit) 'sv_humidity_treatment_heater_use_limit
    Public Const SysVar_HumidityTreatmentHeaterUseHumidityStartPoint As String = NameOf(SysVar_HumidityTreatmentHeaterUseHumidityStartPoint) 'sv_humidity_treatment_heater_use_humidity_start_point
    Public Const SysVar_RadiantionHeaterSetPointAboveHeat As String = NameOf(SysVar_RadiantionHeaterSetPointAboveHeat) 'sv_radiantion_heater_set_point_above_heat
    Public Const SysVar_TunnelModeTransition As String = NameOf(SysVar_TunnelModeTransition) 'sv_tunnel_mode_transition
    Public Const SysVar_AbsoluteHighTempAlarm As String = NameOf(SysVar_AbsoluteHighTempAlarm) 'sv_absolute_high_temp_alarm
    Public Const SysVar_SunriseSunsetDuration As String = NameOf(SysVar_SunriseSunsetDuration) 'sv_sunrise_sunset_duration
    Public Const SysVar_DelayTimeIgnoreWaterOverflowSunrise As String = NameOf(SysVar_DelayTimeIgnoreWaterOverflowSunrise) 'sv_delay_time_ignore_water_overflow_sunrise
    Public Const SysVar_EnableFeedShutoffFeedOvertimeAlarm As String = NameOf(SysVar_EnableFeedShutoffFeedOvertimeAlarm) 'sv_enable_feed_shutoff_feed_overtime_alarm
    Public Const SysVar_AdvancedAirInletOpen As String = NameOf(SysVar_AdvancedAirInletOpen) 'sv_advanced_air_inlet_open
    Public Const SysVar_LevelDiffHighTempAlarm As String = NameOf(SysVar_LevelDiffHighTempAlarm) 'sv_level_diff_high_temp_alarm
    Public Const SysVar_PercentsAboveRefWeight As String = NameOf(SysVar_PercentsAboveRefWeight) 'sv_percents_above_ref_weight
    Public Const SysVar_PercentsBelowRefWeight As String = NameOf(SysVar_PercentsBelowRefWeight) 'sv_percents_below_ref_weight
    Public Const SysVar_TareSensitivity As String = NameOf(SysVar_TareSensitivity) 'sv_tare_sensitivity
    Public Const SysVar_WeighingSensitivity As String = NameOf(SysVar_WeighingSensitivity) 'sv_weighing_sensitivity
    Public Const SysVar_BirdsWeightingStartTime As String = NameOf(SysVar_BirdsWeightingStartTime) 'sv_birds_weighting_start_time
    Public Const SysVar_BirdsWeightingEndTime As String = NameOf(SysVar_BirdsWeightingEndTime) 'sv_birds_weighting_end_time
    Public Const SysVar_FeedCycleLenght As String = NameOf(SysVar_FeedCycleLenght) 'sv_feed_cycle_lenght
    Public Const SysVar_NotUsed_6 As String = NameOf(SysVar_NotUsed_6) 'Not Used
    ''' <summary>
    ''' This key ends in "ForLevelDec" and the next one ends in "ForLevelDev". Replacing "Below"
    ''' with "Above" here gives "SysVar_TempDecreaseAboveTargetForLevelDec", which is not the next
    ''' key's text.
    ''' </summary>
    Public Const SysVar_TempDecreaseBelowTargetForLevelDec As String = NameOf(SysVar_TempDecreaseBelowTargetForLevelDec) 'sv_temp_decrease_below_target_for_level_dec
    Public Const SysVar_TempDecreaseAboveTargetForLevelDev As String = NameOf(SysVar_TempDecreaseAboveTargetForLevelDev) 'sv_temp_decrease_above_target_for_level_dev
    Public Const SysVar_DelayForIgnition As String = NameOf(SysVar_DelayForIgnition) 'sv_delay_for_ignition
    Public Const SysVar_CooldownFactor As String = NameOf(SysVar_CooldownFactor) 'sv_cooldown_factor
    Public Const SysVar_TemperatureDiffForSecondFogger As String = NameOf(SysVar_TemperatureDiffForSecondFogger) 'sv_Temperature_Diff_For_Second_Fogger
    Public Const SysVar_CoolingTemperature As String = NameOf(SysVar_CoolingTemperature) 'sv_cooling_temperature

#End Region

#Region "Sensor Layout"
    ''' <summary>
    ''' The temperature sensor keys carry a letter from A to F with no separator, so
    ''' "SensorLayout_Temp" &amp; Chr(65 + i) gives them for i from 0 to 5.
    ''' </summary>
    Public Const SensorLayout_TempA As String = NameOf(SensorLayout_TempA)

    Public Const SensorLayout_TempB As String = NameOf(SensorLayout_TempB)

    Public Const SensorLayout_TempC As String = NameOf(SensorLayout_TempC)

    Public Const SensorLayout_TempD As String = NameOf(SensorLayout_TempD)

    Public Const SensorLayout_TempE As String = NameOf(SensorLayout_TempE)

    Public Const SensorLayout_TempF As String = NameOf(SensorLayout_TempF)


    ''' <summary>
    ''' The radiation keys run from A to C and the humidity keys from A to B, so a loop sized for
    ''' the six temperature letters would build strings that match no key.
    ''' </summary>
    Public Const SensorLayout_RadiationA As String = NameOf(SensorLayout_RadiationA)
    Public Const SensorLayout_RadiationB As String = NameOf(SensorLayout_RadiationB)
    Public Const SensorLayout_RadiationC As String = NameOf(SensorLayout_RadiationC)

    ''' <summary>
    ''' "SensorLayout_Outside_Temp" does not start with "SensorLayout_Temp", so a prefix loop over
    ''' the lettered temperature keys leaves it out. The same holds for the outside humidity key.
    ''' </summary>
    Public Const SensorLayout_Outside_Temp As String = NameOf(SensorLayout_Outside_Temp)

    Public Const SensorLayout_HumidityA As String = NameOf(SensorLayout_HumidityA)
    Public Const SensorLayout_HumidityB As String = NameOf(SensorLayout_HumidityB)
    Public Const SensorLayout_Outside_Humidity As String = NameOf(SensorLayout_Outside_Humidity)

    ''' <summary>
    ''' This key writes "Static_Pressure" with an underscore. Contains("StaticPressure") does not
    ''' match it, even though it matches every StaticPressure_ key above.
    ''' </summary>
    Public Const SensorLayout_Static_Pressure As String = NameOf(SensorLayout_Static_Pressure)
    Public Const SensorLayout_CO2 As String = NameOf(SensorLayout_CO2)
#End Region

#Region "Input Output Settings"
    ''' <summary>
    ''' These keys start with a lower-case letter. Digital inputs run from 1 to 2 and analog inputs
    ''' from 1 to 4, each written with an underscore before the number.
    ''' </summary>
    Public Const digital_Input_1 As String = NameOf(digital_Input_1)
    Public Const digital_Input_2 As String = NameOf(digital_Input_2)
    Public Const analog_Input_1 As String = NameOf(analog_Input_1)
    Public Const analog_Input_2 As String = NameOf(analog_Input_2)
    Public Const analog_Input_3 As String = NameOf(analog_Input_3)
    Public Const analog_Input_4 As String = NameOf(analog_Input_4)
#End Region

#Region "Birds Weighing"
    ''' <summary>
    ''' The scale keys are lower case with an underscore before the digit, so "scale_1" differs from
    ''' the "Scale1" tail in HistoryScales_Scale1 in both case and separator.
    ''' </summary>
    Public Const scale_1 As String = NameOf(scale_1)
    Public Const scale_2 As String = NameOf(scale_2)
    ''' <summary>
    ''' "scale_scale" repeats the group word. Splitting on the underscore gives "scale" twice, just
    ''' as with Feed_Feed.
    ''' </summary>
    Public Const scale_scale As String = NameOf(scale_scale)
    Public Const scale_factor As String = NameOf(scale_factor)
    Public Const scale_reference As String = NameOf(scale_reference)
#End Region
#Region "LightForFeedDays"
    ''' <summary>
    ''' The group prefix contains "Feed", so Contains("Feed") is true for every LightForFeedDays_
    ''' key as well as for the feeding keys.
    ''' </summary>
    Public Const LightForFeedDays_Day As String = NameOf(LightForFeedDays_Day)
    ''' <summary>From Time</summary>
    Public Const LightForFeedDays_FromTime As String = NameOf(LightForFeedDays_FromTime)
    ''' <summary>To Time</summary>
    Public Const LightForFeedDays_ToTime As String = NameOf(LightForFeedDays_ToTime)
    Public Const LightForFeedDays_LightDimmerDevice As String = NameOf(LightForFeedDays_LightDimmerDevice)
#End Region

#Region "Setup"
    ''' <summary>
    ''' Every key in this group starts with "Setup_". The field part carries the rest, for example
    ''' "Setup_EmptyHouse".
    ''' </summary>
    Public Const Setup_EmptyHouse As String = NameOf(Setup_EmptyHouse)
    ''' <summary>
    ''' This is one key whose text holds both unit names, "Setup_Celsius_Fahrenheit". It has two
    ''' underscores, so splitting it on "_" gives three parts.
    ''' </summary>
    Public Const Setup_Celsius_Fahrenheit As String = NameOf(Setup_Celsius_Fahrenheit)
    Public Const Setup_VentLevels As String = NameOf(Setup_VentLevels)
    Public Const Setup_AnalogOutput1 As String = NameOf(Setup_AnalogOutput1)
    Public Const Setup_AnalogOutput2 As String = NameOf(Setup_AnalogOutput2)
    ''' <summary>
    ''' A VB identifier cannot begin with a digit. The "Setup_" prefix is what makes this name
    ''' legal, and without it "1stTunnelLevel" would not compile.
    ''' </summary>
    Public Const Setup_1stTunnelLevel As String = NameOf(Setup_1stTunnelLevel)
    Public Const Setup_HeatingZones As String = NameOf(Setup_HeatingZones)
    Public Const Setup_Curve As String = NameOf(Setup_Curve)

    ''' <summary>
    ''' "Setup_Curtain" &amp; n &amp; "Open" or "Close" gives the keys for n from 1 to 4. The
    ''' T-curtain keys do not start with "Setup_Curtain", so a StartsWith("Setup_Curtain") filter
    ''' returns eight keys and misses those two.
    ''' </summary>
    Public Const Setup_Curtain1Open As String = NameOf(Setup_Curtain1Open)
    Public Const Setup_Curtain1Close As String = NameOf(Setup_Curtain1Close)
    Public Const Setup_Curtain2Open As String = NameOf(Setup_Curtain2Open)
    Public Const Setup_Curtain2Close As String = NameOf(Setup_Curtain2Close)
    Public Const Setup_Curtain3Open As String = NameOf(Setup_Curtain3Open)
    Public Const Setup_Curtain3Close As String = NameOf(Setup_Curtain3Close)
    Public Const Setup_Curtain4Open As String = NameOf(Setup_Curtain4Open)
    Public Const Setup_Curtain4Close As String = NameOf(Setup_Curtain4Close)
    Public Const Setup_TCurtainOpen As String = NameOf(Setup_TCurtainOpen)
    Public Const Setup_TCurtainClose As String = NameOf(Setup_TCurtainClose)

    ''' <summary>
    ''' The two unit keys end in "Unit", so EndsWith("Unit") matches both, and the temperature unit
    ''' key above, Setup_Celsius_Fahrenheit, does not.
    ''' </summary>
    Public Const Setup_LengthUnit As String = NameOf(Setup_LengthUnit)
    Public Const Setup_CapacityUnit As String = NameOf(Setup_CapacityUnit)
#End Region

    ''' <summary>
    ''' #Region blocks only fold code in the editor. Leaving these keys outside any region has no
    ''' effect on their values.
    ''' </summary>
    Public Const RelayLayout_RelayNo As String = NameOf(RelayLayout_RelayNo)
    ''' <summary>
    ''' The three relay keys share "RelayLayout_". The tails RelayNo and DeviceNo both end in "No",
    ''' so EndsWith("No") alone does not identify one field.
    ''' </summary>
    Public Const RelayLayout_Code As String = NameOf(RelayLayout_Code)
    Public Const RelayLayout_DeviceNo As String = NameOf(RelayLayout_DeviceNo)

#Region "Service Menu"

    ''' <summary>
    ''' The temperature test group ends with a "Calib" field, while the calibration groups below use
    ''' the prefixes "CalibTemperature_" and "CalibrationHumidity_". StartsWith("Calib") matches
    ''' both calibration groups, but StartsWith("Calibration") misses the temperature one.
    ''' </summary>
    Public Const TestTemperature_Sensor As String = NameOf(TestTemperature_Sensor)
    Public Const TestTemperature_Temp As String = NameOf(TestTemperature_Temp)
    Public Const TestTemperature_Calib As String = NameOf(TestTemperature_Calib)


    ''' <summary>
    ''' "CalibTemperature_Sensor" and "TestTemperature_Sensor" share the tail "Temperature_Sensor".
    ''' Only the first word separates a calibration key from a test key.
    ''' </summary>
    Public Const CalibTemperature_Sensor As String = NameOf(CalibTemperature_Sensor)
    Public Const CalibTemperature_Value As String = NameOf(CalibTemperature_Value)
    Public Const CalibTemperature_Factor As String = NameOf(CalibTemperature_Factor)

    ''' <summary>
    ''' The humidity test group has only a sensor key and a value key. It has no Calib field, unlike
    ''' TestTemperature_.
    ''' </summary>
    Public Const TestHumidity_Sensor As String = NameOf(TestHumidity_Sensor)
    Public Const TestHumidity_Hum As String = NameOf(TestHumidity_Hum)

    ''' <summary>
    ''' Value and Factor match the CalibTemperature_ tails, so Replace("CalibTemperature",
    ''' "CalibrationHumidity") maps all three keys across.
    ''' </summary>
    Public Const CalibrationHumidity_Sensor As String = NameOf(CalibrationHumidity_Sensor)
    Public Const CalibrationHumidity_Value As String = NameOf(CalibrationHumidity_Value)
    Public Const CalibrationHumidity_Factor As String = NameOf(CalibrationHumidity_Factor)

#End Region

#Region "versions"
    ''' <summary>
    ''' The three version keys share "VersionInfo_". The tail "Date" belongs to the key text only
    ''' and holds no date value.
    ''' </summary>
    Public Const VersionInfo_Name As String = NameOf(VersionInfo_Name)
    Public Const VersionInfo_Ver As String = NameOf(VersionInfo_Ver)
    Public Const VersionInfo_Date As String = NameOf(VersionInfo_Date)
#End Region

    ''' <summary>
    ''' Const members are implicitly Shared, so every key is read as AC2000_MDT.Fan1 with no
    ''' instance. This constructor takes no arguments and runs no code.
    ''' </summary>
    Public Sub New()

    End Sub
End Class
