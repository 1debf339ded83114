/*
 * Holds the timing record for one command while clsPerformanceDataManager gathers it over several
 * calls. Each timestamp is kept as text, and an empty string means that step has not been reported
 * yet; the manager later parses these strings with DateTime.Parse to compute the total time.
 */
namespace DalnoMex
{
    public class PerformanceData
    {
        #region Members

        /// <summary>
        /// Also the key under which the manager stores this record in its dictionary. The manager
        /// keeps the two equal, so removing the record by MenuId after logging finds the right
        /// entry.
        /// </summary>
        private string _menuId;
        private string _commandSizeInByte;
        private string _receivedRequestFromUITime;
        private string _requestStartProcessTime;
        private string _timeRequestSentToController;
        private string _timeResponseReceivedFromController;
        private string _requestDeliveredToUITime;
        /// <summary>
        /// The manager treats zero as not yet set, so it keeps the first non-zero count supplied.
        /// </summary>
        private int _relatedObjectsCount;

        #endregion

        #region Properties

        public string MenuId
        {
            get { return _menuId; }
            set { _menuId = value; }
        }
        public string CommandSizeInByte
        {
            get { return _commandSizeInByte; }
            set { _commandSizeInByte = value; }
        }
        public string ReceivedRequestFromUITime
        {
            get { return _receivedRequestFromUITime; }
            set { _receivedRequestFromUITime = value; }
        }
        public string RequestStartProcessTime
        {
            get { return _requestStartProcessTime; }
            set { _requestStartProcessTime = value; }
        }
        public string TimeRequestSentToController
        {
            get { return _timeRequestSentToController; }
            set { _timeRequestSentToController = value; }
        }
        public string TimeResponseReceivedFromController
        {
            get { return _timeResponseReceivedFromController; }
            set { _timeResponseReceivedFromController = value; }
        }
        public string RequestDeliveredToUITime
        {
            get { return _requestDeliveredToUITime; }
            set { _requestDeliveredToUITime = value; }
        }
        public int RelatedObjectsCount
        {
            get { return _relatedObjectsCount; }
            set { _relatedObjectsCount = value; }
        }
        #endregion
    }
}
