using System;

namespace SelleTor.Model
{
    public class CollectorNotificationEventArgs : EventArgs
    {
        public bool Success { get; set; }
        public string Message { get; set; }
        public CollectStateEnum CollectState { get; set; }
        public string FileName { get; set; }
        public CollectTypeEnum CollectType { get; set; }
    }
}
