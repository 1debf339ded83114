using System;

namespace SelleTor.Model
{
    public class GUINotificationEventArgs : EventArgs
    {
        public bool Success { get; set; }
        public string Message { get; set; }
        public CollectStateEnum CollectState { get; set; }
        public string FileName { get; set; }
    }

#if REPEAT_OF_MODEL_COLLECTSTATE // a repeat of CollectStateEnum/CollectTypeEnum in CollectState.cs, the copy in use
    public enum CollectStateEnum
    {
        Start,
        End,
        Fail
    }

    public enum CollectTypeEnum
    {
        PreDefinedHousesCollection = 0,
        CalculationsDataForAllHousesByHistoryTableCollection = 1,
        SpecificHistoryTablesCollection = 2,
        SpecificHousesCollection = 3,
        CurrentDataForAllHousesCollection = 4,
        HistoryDataForAllHousesCollection = 5,
        UpdateCaseOnConvertToRnblNewVersion = 6,
        MmlFeedintCollection = 7,
        FeedCastCollection = 8
    }
#endif

}
