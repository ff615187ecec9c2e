/*
 * Updates one installed module in place, in a fixed order. StartUpdate stops each running
 * executable, zips the files recorded as old into a dated backup, and copies the new files from
 * the product's source folder into the module folder. It then runs two CHK commands through the
 * module's Core.dll when flagged, and restarts the module's service if it is stopped. Every step
 * looks up the module's record by name, ignoring case, in the per-license list read through
 * ProductsInDisk, using the license that StartUpdate stored. Steps share one try block, so the
 * first failure skips the rest and is only written to the event log.
 */
using CalmeNia.Business.Persistence;
using CalmeNia.Classes.Logs;
using CalmeNia.Entities;
using CalmeNia.Enums;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.ServiceProcess;
using Utileria.Utileria.Global;

namespace CalmeNia.Business.ModulesUpdate
{
    public class UpdateModule
    {
        /// <summary>
        /// Set by StartUpdate and used by every later step to choose the per-license product file.
        /// Calling a step method before StartUpdate leaves it null.
        /// </summary>
        private string _License;
        private ProductsInDisk _ProductsInDisk;
        public UpdateModule()
        {
            _ProductsInDisk = new ProductsInDisk();
        }
        public void StartUpdate(Module module, string license)
        {
            try
            {
                _License = license;
                FileLog.Save("Updating modulo [" + module.Name + "]");
                // All running executables are stopped before any file is touched. A service
                // executable that cannot be found makes IsActiveExecutable throw, which aborts the
                // whole update before the backup.
                foreach (var executable in module.Executables)
                {
                    FileLog.Save("Verifying status modulo [" + module.Name + "]");
                    if (IsActiveExecutable(module, executable))
                    {
                        StopExecutable(module, executable);
                    }
                }
                FileLog.Save("Backuping modulo [" + module.Name + "]");
                CreateBackupFiles(module);
                FileLog.Save("Copying Files Modulo[" + module.Name + "]");
                CopyFiles(module);
                //Leer productos en disco y ejecutar el chk
                FileLog.Save("Executing CHK Modulo[" + module.Name + "]");
                ExecuteChk(module);
                //Reiniciar Proceso
                FileLog.Save("Restarting Service Modulo[" + module.Name + "]");
                RestartProcesses(module);
            }
            catch (Exception ex)
            {
                EventLogs.Save("StartUpdate: " + ex.Message, EventLogEntryType.Error);
            }
        }
        /// <summary>
        /// Exe types are checked through processes, and every other type is treated as a Windows
        /// service. Errors are rethrown with the method name prefixed.
        /// </summary>
        public bool IsActiveExecutable(Module module, Executable executable)
        {
            try
            {
                if (executable.ExecutableType == ExecutableType.Exe)
                    return IsExeRunning(module, executable);

                return IsServiceRunning(module, executable);
            }
            catch (Exception ex)
            {
                throw new Exception("IsActiveExecutable: " + ex.Message, ex);
            }
        }
        public void StopExecutable(Module module, Executable executable)
        {
            try
            {
                if (executable.ExecutableType == ExecutableType.Exe)
                {
                    StopExe(module, executable);
                }
                else
                {
                    StopService(module, executable);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("StopModule: " + ex.Message, ex);
            }
        }
        /// <summary>
        /// Example: module "Core App", version "1.2" produces
        /// &lt;FilesPath&gt;\Versions\1.2\CoreApp-1.2_&lt;yyyy-MM-dd&gt;.zip. If no record matches
        /// the module name, productInDisk is null and the loop throws, surfacing as a
        /// CreateBackupFiles error.
        /// </summary>
        public void CreateBackupFiles(Module module)
        {
            try
            {
                var productInDisk = _ProductsInDisk.Deserialize(_License).Find(x => x.Name.Equals(module.Name, StringComparison.OrdinalIgnoreCase));
                var backupPath = module.FilesPath;
                var pathVersions = Path.Combine(module.FilesPath, "Versions", module.Version);
                var backupFile = Path.Combine(pathVersions, $"{module.Name.Replace(" ", "")}-{module.Version}_{DateTime.Now:yyyy-MM-dd}.zip");

                if (!Directory.Exists(pathVersions))
                    Directory.CreateDirectory(pathVersions);

                // Creates or truncates the zip to zero length, so FileMode.Open succeeds and
                // Update mode starts a fresh archive. A second backup on the same day replaces the
                // first.
                File.Create(backupFile).Dispose();

                using (FileStream zipToOpen = new FileStream(backupFile, FileMode.Open))
                {
                    using (ZipArchive archive = new ZipArchive(zipToOpen, ZipArchiveMode.Update))
                    {
                        foreach (var file in productInDisk.OldFiles)
                        {
                            // Names that resolve outside the module folder throw. Old files
                            // already missing on disk are skipped silently, and the entry keeps
                            // the relative name, so subfolders are preserved inside the zip.
                            string filePath = CombineInFolder(backupPath, file.Name);

                            if (File.Exists(filePath))
                                archive.CreateEntryFromFile(filePath, file.Name);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("CreateBackupFiles: " + ex.Message, ex);
            }
        }
        /// <summary>
        /// Copies each entry of Files from the record's FilesPath into the module folder,
        /// overwriting existing files. A missing source file throws and stops the loop, and files
        /// already copied stay in place.
        /// </summary>
        public void CopyFiles(Module module)
        {
            try
            {
                var productInDisk = _ProductsInDisk.Deserialize(_License).Find(x => x.Name.Equals(module.Name, StringComparison.OrdinalIgnoreCase));
                var paste = module.FilesPath;

                foreach (var file in productInDisk.Files)
                {
                    var copy = CombineInFolder(productInDisk.FilesPath, file.Name);
                    var pasteComplete = CombineInFolder(paste, file.Name ?? "");
                    File.Copy(copy, pasteComplete, true);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("CopyFiles: " + ex.Message, ex);
            }
        }
        /// <summary>
        /// Returns without doing anything when the record's ExecuteCHK is false. For "Core App" the
        /// target is &lt;FilesPath&gt;\CoreAppCore.dll.
        /// </summary>
        public void ExecuteChk(Module module)
        {
            try
            {
                var productInDisk = _ProductsInDisk.Deserialize(_License).Find(x => x.Name.Equals(module.Name, StringComparison.OrdinalIgnoreCase));

                if (!productInDisk.ExecuteCHK)
                    return;

                string CoreDll = Path.Combine(module.FilesPath, module.Name.Replace(" ", "") + "Core.dll");
                string Comando = string.Empty;
                string Title = "";
                CLS_ExecuteProcess executeProcess = new CLS_ExecuteProcess();

                Comando = "NASA XXXX CHK";
                executeProcess.ExecuteProcess(Title, CoreDll, Comando);

                // Issued after the first command's call returns, with the same empty title and
                // DLL.
                Comando = "NASA XXXX CHK_SATPROCESS_PROJECTS";
                executeProcess.ExecuteProcess(Title, CoreDll, Comando);
            }
            catch (Exception ex)
            {
                throw new Exception("ExecuteChk: " + ex.Message, ex);
            }
        }
        /// <summary>
        /// Only a service is restarted. Exe processes killed earlier are not started again here.
        /// The first service executable whose name contains the module name is used, and the method
        /// returns quietly if there is none or if no installed service matches it.
        /// </summary>
        public void RestartProcesses(Module module)
        {
            try
            {
                if (module.Executables.Count(x => x.ExecutableType == ExecutableType.Service) <= 0)
                    return;

                var executable = module.Executables.Find(x => x.Name.Contains(module.Name) && x.ExecutableType == ExecutableType.Service);

                if (executable is null)
                    return;

                var serviceController = GetService(module, executable);

                if (serviceController is null)
                    return;

                if (serviceController.Status == ServiceControllerStatus.Stopped)
                {
                    // WaitForStatus throws a TimeoutException if the service is not Running within
                    // 15 seconds, and the exception is rethrown as a RestartProcesses error.
                    TimeSpan timeout = TimeSpan.FromMilliseconds(15000);

                    serviceController.Start();
                    serviceController.WaitForStatus(ServiceControllerStatus.Running, timeout);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("RestartProcesses: " + ex.Message, ex);
            }
        }
        /// <summary>
        /// Resolves both paths to absolute form and requires the result to lie under the base plus
        /// a separator. Example: base C:\App and name "..\x.dll" resolve to C:\x.dll, which does
        /// not start with "C:\App\", so it throws. The trailing separator also keeps
        /// C:\AppOld\x.dll from passing. A null or empty name resolves to the base itself and also
        /// throws, and a null or empty base means the current directory.
        /// </summary>
        private static string CombineInFolder(string basePath, string name)
        {
            string baseFull = Path.GetFullPath(string.IsNullOrEmpty(basePath) ? "." : basePath);
            string full = Path.GetFullPath(Path.Combine(baseFull, name ?? ""));
            string prefix = baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) ? baseFull : baseFull + Path.DirectorySeparatorChar;

            if (!full.StartsWith(prefix, StringComparison.OrdinalIgnoreCase))
                throw new InvalidOperationException("El archivo [" + name + "] no esta dentro de la carpeta del modulo");

            return full;
        }
        /// <summary>
        /// First filters all processes by ProcessName containing executable.Name. It then keeps
        /// only those whose main module path equals &lt;FilesPath&gt;\&lt;Name&gt;.exe with a
        /// case-sensitive comparison, so copies running from other folders are ignored.
        /// </summary>
        private List<Process> GetProcesses(Module module, Executable executable)
        {
            try
            {
                string fileName = executable.Name + ".exe";
                string path = Path.Combine(module.FilesPath, fileName);

                List<Process> processList = Process.GetProcesses()
                    .Where(x => x.ProcessName.Contains(executable.Name)).ToList();

                List<Process> processes = new List<Process>();

                foreach (var process in processList)
                {
                    // Reading MainModule of a process this account cannot open throws, and that
                    // exception ends the whole lookup.
                    if (process.MainModule.FileName == path)
                    {
                        processes.Add(process);
                    }
                }

                return processes;
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Returns the first service whose name contains executable.Name and whose registry
        /// ImagePath equals &lt;FilesPath&gt;\&lt;Name&gt;.exe character for character. Any quoting
        /// or arguments stored in ImagePath prevent a match, and null is returned when nothing
        /// matches.
        /// </summary>
        private ServiceController GetService(Module module, Executable executable)
        {
            try
            {
                string wPath = @"HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services";
                string wPathKey = "ImagePath";
                string fileName = executable.Name + ".exe";
                string path = Path.Combine(module.FilesPath, fileName);

                List<ServiceController> serviceList = ServiceController.GetServices()
                    .Where(x => x.ServiceName.Contains(executable.Name)).ToList();

                ServiceController service = null;

                foreach (var servicio in serviceList)
                {
                    // GetValue returns the supplied default null when the value is absent, so such
                    // services compare unequal and are skipped.
                    var ServiceRegister = Registry.GetValue(wPath + @"\" + servicio.ServiceName, wPathKey, null);
                    var servicePath = ServiceRegister?.ToString();

                    if (path.Equals(servicePath))
                    {
                        service = servicio;
                        break;
                    }
                }

                return service;
            }
            catch (Exception)
            {
                throw;
            }
        }
        private bool IsExeRunning(Module module, Executable executable)
        {
            try
            {
                var processes = GetProcesses(module, executable);

                if (processes.Count > 0)
                    return true;

                return false;
            }
            catch (Exception ex)
            {
                throw new Exception("IsExeRunning: " + ex.Message);
            }
        }
        /// <summary>
        /// Unlike RestartProcesses, a missing service here is an error rather than a skip, so a
        /// service executable that is not installed fails the update.
        /// </summary>
        private bool IsServiceRunning(Module module, Executable executable)
        {
            try
            {
                var serviceController = GetService(module, executable);

                if (serviceController is null)
                    throw new Exception("No se encontro el servicio");

                if (serviceController.Status == ServiceControllerStatus.Running)
                    return true;

                return false;
            }
            catch (Exception ex)
            {
                throw new Exception("IsServiceRunning: " + ex.Message);
            }
        }
        /// <summary>
        /// Kills every matching process without waiting for it to exit before the next step begins.
        /// </summary>
        private void StopExe(Module module, Executable executable)
        {
            try
            {
                var processList = GetProcesses(module, executable);

                foreach (var process in processList)
                {
                    process.Kill();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("StopExe: " + ex.Message, ex);
            }
        }
        /// <summary>
        /// Stop is requested only when CanStop is true, but the wait for Stopped always runs. A
        /// service that cannot stop therefore times out after 5 seconds and throws.
        /// </summary>
        private void StopService(Module module, Executable executable)
        {
            try
            {
                var serviceController = GetService(module, executable);

                if (serviceController is null)
                    throw new Exception("No se encontro el servicio");

                if (serviceController.CanStop)
                    serviceController.Stop();

                TimeSpan timeout = TimeSpan.FromMilliseconds(5000);
                serviceController.WaitForStatus(ServiceControllerStatus.Stopped, timeout);
            }
            catch (Exception ex)
            {
                throw new Exception("StopService: " + ex.Message, ex);
            }
        }
    }
}
