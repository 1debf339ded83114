namespace Element.Common.Models
{
    public class QueueStatus
    {
        /// <summary>
        /// Indicated how many requests was waiting when issue new request
        /// </summary>
        public int NumRequestsBeforeSend { get; set; }
        /// <summary>
        /// indicated how many request waiting after request got added
        /// </summary>
        public int NumRequestsAfterSend { get; set; }
        /// <summary>
        /// indicates how many request got responses
        /// </summary>
        public int NumRequestsRecieved { get; set; }
        /// <summary>
        /// indicates to the ui thread that request will not return result and ui thread should reissue new request to get this data
        /// this can happen when request get cleared as we do not want to wait single request to complete before issuing another
        /// </summary>
        public bool RequiresFetch { get; set; }
    }
}
