using CalmeNia.Classes.Logs;
using CalmeNia.Enums;
using System;
using System.Threading;

namespace CalmeNia.Business.Monitors
{
    /// <summary>
    /// Monitor cycle: Process runs on a timer thread at Start, and base.Process() arms the next
    /// pass after Interval. An exception from a pass is logged and the cycle goes on.
    /// </summary>
    public abstract class BaseMonitor
    {
        private Timer _Timer;

        public MonitorStatus Status { get; private set; } = MonitorStatus.STOPED;
        public TimeSpan Interval { get; set; } = TimeSpan.FromMinutes(1);

        public void Start()
        {
            Status = MonitorStatus.RUNNING;
            _Timer = new Timer(Run, null, Timeout.Infinite, Timeout.Infinite);
            _Timer.Change(0, Timeout.Infinite);
        }

        /// <summary>
        /// Ends the cycle; a pass that is running is waited for.
        /// </summary>
        public void Stop()
        {
            Status = MonitorStatus.STOPED;
            using (var passEnded = new ManualResetEvent(false))
            {
                if (_Timer != null && _Timer.Dispose(passEnded))
                    passEnded.WaitOne();
            }
        }

        protected virtual void Process()
        {
            if (Status == MonitorStatus.RUNNING)
                _Timer.Change(Interval, Timeout.InfiniteTimeSpan);
        }

        private void Run(object state)
        {
            try
            {
                Process();
            }
            catch (Exception e)
            {
                FileLog.Save(GetType().Name + ": " + e.Message);
            }
        }
    }
}
