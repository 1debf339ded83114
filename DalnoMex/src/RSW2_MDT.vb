''' <summary>
''' Defines public string constants that serve as fixed keys, each made of a group prefix, an
''' underscore and a field name, such as the "AugerTime", "FeedCycle", "SystemParameter", "Relays"
''' and "VersionInfo" groups. Each value matches its constant's name, except for the two TestSilo
''' keys. Callers that share these constants rather than typing literals all spell a key exactly the
''' same way.
''' </summary>
Public Class RSW2_MDT
  ''' <summary>
  ''' Four AugerTime keys form one group that is told apart by the shared "AugerTime_" prefix.
  ''' </summary>
  Public Const AugerTime_AugerNumber As String = "AugerTime_AugerNumber"
  Public Const AugerTime_FromTime As String = "AugerTime_FromTime"
  Public Const AugerTime_ToTime As String = "AugerTime_ToTime"
  Public Const AugerTime_Quantity As String = "AugerTime_Quantity"
  ''' <summary>
  ''' Seven FeedCycle keys, one per weekday from Sunday through Saturday, in that order; names stand
  ''' as written.
  ''' </summary>
  Public Const FeedCycle_Sunday As String = "FeedCycle_Sunday"
  Public Const FeedCycle_Monday As String = "FeedCycle_Monday"
  Public Const FeedCycle_Tuesday As String = "FeedCycle_Tuesday"
  Public Const FeedCycle_Wensday As String = "FeedCycle_Wensday"
  Public Const FeedCycle_Thursday As String = "FeedCycle_Thursday"
  Public Const FeedCycle_Friday As String = "FeedCycle_Friday"
  Public Const FeedCycle_Saturday As String = "FeedCycle_Saturday"
  ''' <summary>
  ''' SystemParameter keys; SystemParameter_FeedCycle is a single key, separate from the seven
  ''' per-day FeedCycle_ keys above.
  ''' </summary>
  Public Const SystemParameter_MinimumFill As String = "SystemParameter_MinimumFill"
  Public Const SystemParameter_ResumeTime As String = "SystemParameter_ResumeTime"
  Public Const SystemParameter_LowLimit1 As String = "SystemParameter_LowLimit1"
  Public Const SystemParameter_LowLimit2 As String = "SystemParameter_LowLimit2"
  Public Const SystemParameter_FillDetection As String = "SystemParameter_FillDetection"
  Public Const SystemParameter_WeigthUnit As String = "SystemParameter_WeigthUnit"
  Public Const SystemParameter_FeedByQuantity As String = "SystemParameter_FeedByQuantity"
  Public Const SystemParameter_FeedCycle As String = "SystemParameter_FeedCycle"
  Public Const Silo1Inv_FeedBinWeight As String = "Silo1Inv_FeedBinWeight"

  'Added 29/09/2021
  Public Const AlarmReset_ResetActiveAlarms As String = "AlarmReset_ResetActiveAlarms"

  ''' <summary>
  ''' AlarmTime keys share the FromTime/ToTime field names used by AugerTime, differing only in
  ''' prefix.
  ''' </summary>
  Public Const AlarmTime_Message As String = "AlarmTime_Message"
  Public Const AlarmTime_FromTime As String = "AlarmTime_FromTime"
  Public Const AlarmTime_ToTime As String = "AlarmTime_ToTime"
  Public Const Time_ControllerDate As String = "Time_ControllerDate"
  Public Const Time_Time As String = "Time_Time"
  Public Const FeedSupply_FeedSupplyDate As String = "FeedSupply_FeedSupplyDate"
  Public Const FeedSupply_Supply1 As String = "FeedSupply_Supply1"
  Public Const FeedSupply_Inventory1 As String = "FeedSupply_Inventory1"
  Public Const FeedSupply_Supply2 As String = "FeedSupply_Supply2"
  Public Const FeedSupply_Inventory2 As String = "FeedSupply_Inventory2"
  ''' <summary>
  ''' SiloFilling and SiloFilling2 carry the same three field names, so code choosing between them
  ''' only swaps the prefix.
  ''' </summary>
  Public Const SiloFilling_FillingSiloDate As String = "SiloFilling_FillingSiloDate"
  Public Const SiloFilling_Filled As String = "SiloFilling_Filled"
  Public Const SiloFilling_Inventory As String = "SiloFilling_Inventory"

  Public Const SiloFilling2_FillingSiloDate As String = "SiloFilling2_FillingSiloDate"
  Public Const SiloFilling2_Filled As String = "SiloFilling2_Filled"
  Public Const SiloFilling2_Inventory As String = "SiloFilling2_Inventory"

  Public Const Alarms_MessageID As String = "Alarms_MessageID"
  ''' <summary>
  ''' GrowthDay is the only key here with no group prefix and no underscore.
  ''' </summary>
  Public Const GrowthDay As String = "GrowthDay"
  Public Const Event_Message As String = "Event_Message"
  Public Const Event_Time As String = "Event_Time"
  Public Const Alarms_AlarmDate As String = "Alarms_AlarmDate"
  Public Const Events_MessageID As String = "Events_MessageID"
  Public Const Events_EventDate As String = "Events_EventDate"
  ''' <summary>
  ''' Nine relay keys, numbered 1 through 9.
  ''' </summary>
  Public Const Relays_Relay1 As String = "Relays_Relay1"
  Public Const Relays_Relay2 As String = "Relays_Relay2"
  Public Const Relays_Relay3 As String = "Relays_Relay3"
  Public Const Relays_Relay4 As String = "Relays_Relay4"
  Public Const Relays_Relay5 As String = "Relays_Relay5"
  Public Const Relays_Relay6 As String = "Relays_Relay6"
  Public Const Relays_Relay7 As String = "Relays_Relay7"
  Public Const Relays_Relay8 As String = "Relays_Relay8"
  Public Const Relays_Relay9 As String = "Relays_Relay9"
  ''' <summary>
  ''' The value uses "/" where the name uses "_", since "/" cannot appear in a Visual Basic
  ''' identifier, so here name and value text differ.
  ''' </summary>
  Public Const TestSilo1_A_D As String = "TestSilo1_A/D"
  Public Const TestSilo2_A_D As String = "TestSilo2_A/D"
  ''' <summary>
  ''' One pulse factor key per feed line, 1 and 2.
  ''' </summary>
  Public Const Feed1PerPulse_Factor As String = "Feed1PerPulse_Factor"
  Public Const Feed2PerPulse_Factor As String = "Feed2PerPulse_Factor"
  Public Const VersionInfo_Name As String = "VersionInfo_Name"
  Public Const VersionInfo_Ver As String = "VersionInfo_Ver"
  Public Const VersionInfo_Date As String = "VersionInfo_Date"

  'Added 18/12/2020
  Public Const Rled_LightDimmer As String = "Rled_LightDimmer"
End Class
