/*
 * Holds one item's enqueue and send tick stamps alongside two timeouts given in seconds. It checks
 * elapsed ticks against those timeouts, converted with TimeSpan.FromSeconds; for example, 2.5
 * seconds becomes 25,000,000 ticks.
 */
using System;

namespace Element.Common.Models
{
    public class Timestamp : IComparable<Timestamp>
    {
        private readonly double _TimeoutSecEnqueued;
        private readonly double _TimeoutSecSent;

        public long Enqueued { get; set; }
        public long Sent { get; set; }

        public bool IsTimeOutSent(long ticksNow) =>
            ticksNow - Enqueued > GetTimeoutTicksSent();

        public bool IsTimeOutEnqueued(long ticksNow) => ticksNow - Sent > GetTimeoutTicksEnqueued();

        private long GetTimeoutTicksEnqueued()
        {
            return TimeSpan.FromSeconds(_TimeoutSecEnqueued).Ticks;
        }

        private long GetTimeoutTicksSent()
        {
            return TimeSpan.FromSeconds(_TimeoutSecSent).Ticks;
        }

        /// <summary>
        /// Orders by the length of the enqueue timeout, not by the stored tick values.
        /// </summary>
        public int CompareTo(Timestamp other) => GetTimeoutTicksEnqueued().CompareTo(other.GetTimeoutTicksEnqueued());

        public Timestamp(double timeoutSent, double timeoutEnqueued)
        {
            _TimeoutSecSent = timeoutSent;
            _TimeoutSecEnqueued = timeoutEnqueued;
        }
    }
}
