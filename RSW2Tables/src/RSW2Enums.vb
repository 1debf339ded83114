''' <summary>
''' Names that the RSW2 tables use and no file holds; only the members they
''' use.
''' </summary>
Public Enum eRSW2_VersionProtocol
    ver3 = 3
    ver4 = 4
End Enum

''' <summary>
''' The index commands of the new history tables: the same commands as the older index tables
''' (HistoryReceivedIndexesTables.vb). No file names the feed-and-water index command: 63 is the
''' number after the feed-and-water history (62).
''' </summary>
Public Enum eTableCommands As Short
    CMD_GET_HISTORY_SILO1_FILLING_INDEXES = 24
    CMD_GET_HISTORY_SILO2_FILLING_INDEXES = 25
    CMD_GET_HISTORY_FEED_INDEXES = 30
    CMD_GET_HISTORY_ALARM_INDEXES = 35
    CMD_GET_HISTORY_EVENTS_INDEXES = 48
    CMD_GET_HISTORY_FEED_WATER_INDEXES = 63
End Enum

''' <summary>The module a log line comes from; the tables log as UNKNOWN.</summary>
Public Enum MODULES_NAMES As Byte
    UNKNOWN
End Enum

Public Class GeneralData
    ''' <summary>The history types by their index command.</summary>
    Public Enum e_History_type As Short
        FeedWater = eTableCommands.CMD_GET_HISTORY_FEED_WATER_INDEXES
    End Enum
End Class
