''' <summary>
''' Fixed string names for irrigation settings: seven program selector entries S1 to S7, filter and
''' program entries, three extension output-level entries and a failure message entry. The two
''' HistoryIrrigationLog entries are templates with a {0} slot, so String.Format with a fertilizer
''' number such as 2 gives "HistoryIrrigationLog_Fert2_Qty" and "HistoryIrrigationLog_Fert2_Time".
''' </summary>
Public Class IRRIGATION_MDT
    Public Const ProgSelectorS1 As String = "ProgSelectorS1"
    Public Const ProgSelectorS2 As String = "ProgSelectorS2"
    Public Const ProgSelectorS3 As String = "ProgSelectorS3"
    Public Const ProgSelectorS4 As String = "ProgSelectorS4"
    Public Const ProgSelectorS5 As String = "ProgSelectorS5"
    Public Const ProgSelectorS6 As String = "ProgSelectorS6"
    Public Const ProgSelectorS7 As String = "ProgSelectorS7"
    Public Const MainFilterDelay As String = "Main_Filter_Delay"
    Public Const ProgNumber As String = "Prog_Number"
    Public Const FilterToFlush As String = "Irrigation_FilterToFlush"
    Public Const Irrigation_Program As String = "Irrigation_Program"

    Public Const OutputLevel_Ext1 As String = "AlarmAlarmDef_ShortOutputLevel_Ext1"
    Public Const OutputLevel_Ext2 As String = "AlarmAlarmDef_ShortOutputLevel_Ext2"
    Public Const OutputLevel_Ext3 As String = "AlarmAlarmDef_ShortOutputLevel_Ext3"

    Public Const FailureMessage As String = "Manual_Message"

    Public Const HistoryIrrigationLog_FertQtyTemplate As String = "HistoryIrrigationLog_Fert{0}_Qty"
    Public Const HistoryIrrigationLog_FertTimeTemplate As String = "HistoryIrrigationLog_Fert{0}_Time"
End Class
