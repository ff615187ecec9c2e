/*
 * Runs as the Windows service that hosts the updater. OnStart marks the shared GlobalProperties
 * status RUNNING, starts the three monitors, and starts a one-second poll that waits for a monitor
 * to set the status to UPDATE; the poll then disposes itself and runs the self-update. OnStop sets
 * STOPPING, ends the poll, stops each monitor, which waits for any pass in progress, and finishes
 * at STOPED.
 */
using CalmeNia.Business.AutoUpdate;
using CalmeNia.Business.Monitors;
using CalmeNia.Business.Service;
using CalmeNia.Classes;
using CalmeNia.Enums;
using System.ServiceProcess;
using System.Threading;

namespace CalmeNia
{
    /// <summary>
    /// The updater service: runs the three monitors, and the self-update once CheckUpdateService
    /// has set ServiceStatus to UPDATE.
    /// </summary>
    public class GaltaRelService : ServiceBase
    {
        private BaseMonitor[] monitors;
        private Timer updateWatch;

        public GaltaRelService()
        {
            ServiceName = ServiceManager.ServiceName;
        }

        public static void Main()
        {
            Run(new GaltaRelService());
        }

        protected override void OnStart(string[] args)
        {
            GlobalProperties.ServiceStatus = ServiceStatus.RUNNING;
            monitors = new BaseMonitor[] { new CheckModuleVersions(), new CheckUpdateModule(), new CheckUpdateService() };

            foreach (var monitor in monitors)
                monitor.Start();

            updateWatch = new Timer(WatchUpdate, null, 1000, 1000);
        }

        private void WatchUpdate(object state)
        {
            if (GlobalProperties.ServiceStatus != ServiceStatus.UPDATE)
                return;

            updateWatch.Dispose();
            // Runs on the poll timer's thread; the StopService step at its end stops this service,
            // which brings the service manager to call OnStop.
            new ProcessAutoUpdate().StartUpdate();
        }

        protected override void OnStop()
        {
            GlobalProperties.ServiceStatus = ServiceStatus.STOPPING;
            updateWatch.Dispose();

            foreach (var monitor in monitors)
                monitor.Stop();

            GlobalProperties.ServiceStatus = ServiceStatus.STOPED;
        }
    }
}
