using System;
using System.Threading;
using System.Threading.Tasks;
using Element.Common.Interfaces;

namespace Element.RNBLNext.Services
{
    // The timers RnblService keeps per house and room.
    public class ConnectionStatusTimer
    {
    }

    /// <summary>Runs a house room's check every period, one run at a time, until it is disposed.</summary>
    public class DashboardTimer : IDisposable
    {
        private readonly Timer _Timer;

        public DashboardTimer(Func<Task> check, TimeSpan period, IRnblLoggerService logger)
        {
            _Timer = new Timer(async _ =>
            {
                try
                {
                    await check();
                }
                catch (Exception e)
                {
                    logger.Error(GetType().Name + ": " + e);
                }
                try
                {
                    _Timer.Change(period, Timeout.InfiniteTimeSpan);
                }
                catch (ObjectDisposedException)
                {
                }
            }, null, Timeout.InfiniteTimeSpan, Timeout.InfiniteTimeSpan);
            _Timer.Change(period, Timeout.InfiniteTimeSpan);
        }

        public void Dispose() => _Timer.Dispose();
    }

    public class ActiveAlarmsTimer : DashboardTimer
    {
        public ActiveAlarmsTimer(Func<Task> check, TimeSpan period, IRnblLoggerService logger) : base(check, period, logger)
        {
        }
    }
}
