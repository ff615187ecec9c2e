/*
 * Prepares a self-update of the Windows service named in GlobalProperties. It fills an embedded
 * script template with the download folder, the install folder and the service name. It then
 * registers a Task Scheduler task, or reschedules an existing one, to run that script once, five
 * minutes later, at the highest run level. Last, it stops the service. StartUpdate runs these
 * steps in that order. The script and task steps rethrow their errors, so a failure in either
 * means the service is never stopped, while StopService only logs its own errors. All paths are
 * fixed in the constructor, which also creates the Scripts folder.
 */
using CalmeNia.Classes;
using CalmeNia.Classes.Logs;
using Microsoft.Win32.TaskScheduler;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.ServiceProcess;

namespace CalmeNia.Business.AutoUpdate
{
    public class ProcessAutoUpdate
    {
        private readonly string serviceName;
        private readonly string scheduleTaskName;
        private readonly string pathScripts;
        private readonly string scriptName;
        private readonly string scriptStartServiceFullName;
        private readonly string filesUpdate;
        
        public ProcessAutoUpdate()
        {
            serviceName = GlobalProperties.ServiceName;
            // Task and script names come from the service name, e.g. a service "X" gives task
            // "StartX" and script "StartX.vbs" under Scripts.
            scheduleTaskName = "Start" + serviceName;
            // Scripts live beside the service's own files, where only those who may change the
            // service can write; the task runs them with the highest privileges.
            string localPath = AppDomain.CurrentDomain.BaseDirectory;
            pathScripts = Path.Combine(localPath, "Scripts");
            scriptName = scheduleTaskName + ".vbs";
            scriptStartServiceFullName = Path.Combine(pathScripts, scriptName);
            // The download root joined with the module name becomes the source folder substituted
            // into the script.
            filesUpdate = Path.Combine(GlobalProperties.RootDownloadPath, GlobalProperties.ServiceModule.Name);
            
            // The folder must exist before CreateUpdateScript writes into it, or File.WriteAllText
            // throws.
            if (!Directory.Exists(pathScripts))
            {
                Directory.CreateDirectory(pathScripts);
            }
        }

        public void StartUpdate()
        {
            try
            {
                FileLog.Save("Create Scripts...", "UpdateService");
                CreateUpdateScript();
                FileLog.Save("Create Schedule Task...", "UpdateService");
                CreateScheduleStartupTask();
                FileLog.Save("Stop Service...", "UpdateService");
                StopService();
            }
            catch (Exception ex)
            {
                EventLogs.Save("StartUpdate: " + ex.Message, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Looks up the service by exact, case-sensitive name and waits up to 5 seconds for
        /// Stopped. If CanStop is false it still waits. A timeout or missing service is only
        /// logged, not rethrown.
        /// </summary>
        private void StopService()
        {
            try
            {
                ServiceController service = ServiceController.GetServices().FirstOrDefault(
                    item => item.ServiceName.Equals(serviceName));
                TimeSpan timeout = TimeSpan.FromMilliseconds(5000);

                if (service == null)
                {
                    throw new Exception("No se encontro el servicio");
                }

                if (service.CanStop)
                {
                    service.Stop();
                }

                service.WaitForStatus(ServiceControllerStatus.Stopped, timeout);
            }
            catch (Exception ex)
            {
                EventLogs.Save("StopService: " + ex.Message, EventLogEntryType.Error);
            }
        }

        private void CreateScheduleStartupTask()
        {
            try
            {
                using (TaskService ts = new TaskService())
                {
                    // A null result sends control to the first-time registration branch.
                    Task task = ts.GetTask(scheduleTaskName);
                    
                    if (task == null)
                    {
                        TaskDefinition td = ts.NewTask();
                        td.RegistrationInfo.Description = "Lanzador automatico de actualizacion de Servicio";
                        td.Principal.RunLevel = TaskRunLevel.Highest;
                        // A one-shot trigger at local time now plus five minutes, e.g. a call at
                        // 10:00 fires at 10:05.
                        td.Triggers.Add(new TimeTrigger(DateTime.Now.AddMinutes(5)));
                        td.Actions.Add(new ExecAction(scriptStartServiceFullName, null, null));
                        ts.RootFolder.RegisterTaskDefinition(scheduleTaskName, td);
                    }
                    else
                    {
                        TaskDefinition td = task.Definition;
                        // Old triggers are cleared so that only the new time remains. The existing
                        // action and run level are kept as registered.
                        td.Triggers.Clear();
                        td.Triggers.Add(new TimeTrigger(DateTime.Now.AddMinutes(5)));
                        ts.RootFolder.RegisterTaskDefinition(scheduleTaskName, td);
                    }
                }
            }
            catch (Exception ex)
            {
                EventLogs.Save("CreateScheduleStartupTask: " + ex.Message, EventLogEntryType.Error);
                throw;
            }
        }

        private void CreateUpdateScript()
        {
            try
            {
                string startServiceContent = Properties.Resources.StartServiceScript;
                // Replace swaps every occurrence of a placeholder and leaves the text unchanged if
                // a placeholder is absent.
                startServiceContent = startServiceContent.Replace("$SOURCE_FILES$", filesUpdate);
                startServiceContent = startServiceContent.Replace("$DESTINATION_FILES$", AppDomain.CurrentDomain.BaseDirectory);
                startServiceContent = startServiceContent.Replace("$SERVICE_NAME$", serviceName);
                
                // Overwrites any earlier script, so each update writes the current paths.
                File.WriteAllText(scriptStartServiceFullName, startServiceContent);
            }
            catch (Exception ex)
            {
                EventLogs.Save("CreateUpdateScript: " + ex.Message, EventLogEntryType.Error);
                throw;
            }
        }
    }
}
