/*
 * Installs, removes, starts and stops a Windows service by running sc commands through a hidden
 * cmd.exe launched with the runas verb, and reads its state through ServiceController. Every
 * public operation first calls IsServiceInstalled and throws if the service is not in the expected
 * state. Install and uninstall check the installed state again after the command and throw when it
 * did not change. Start and stop wait for the command to exit but do not check the resulting
 * status. The static servicePath chooses the folder that holds the service executable.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.ServiceProcess;

namespace CalmeNia.Business.Service
{
    public class ServiceManager
    {
        /// <summary>
        /// The same name is passed to every sc command and to each ServiceController lookup.
        /// </summary>
        public const string ServiceName = "GaltaRelService";

        private const string _ServiceExe = "GaltaRelService.exe";
        /// <summary>
        /// When null, empty or whitespace, the executable is looked up in the application's base
        /// directory; for example "C:\Svc" gives C:\Svc\ followed by the executable name.
        /// </summary>
        public static string servicePath;

        public static void InstallService()
        {
            try
            {
                if (IsServiceInstalled())
                {
                    throw new Exception("El servicio de GaltaRelService ya está instalado en su sistema.");
                }

                string serviceExe;
                if (string.IsNullOrWhiteSpace(servicePath))
                {
                    serviceExe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _ServiceExe);
                }
                else
                {
                    serviceExe = Path.Combine(servicePath, _ServiceExe);
                }

                // The path is checked before running sc, because sc create registers a service
                // even for a binary path that does not exist.
                if (!File.Exists(serviceExe))
                {
                    throw new Exception("No se encontró GaltaRelService.exe reinstale o actualice a una versión mas actual.");
                }

                using (Process process = new Process()
                {
                    StartInfo = new ProcessStartInfo
                    {
                        WindowStyle = ProcessWindowStyle.Hidden,
                        FileName = "cmd.exe",
                        Arguments = $"/C sc create {ServiceName} binpath= \"{serviceExe}\" start= auto displayname= \"Servicio de actualización de Minetra\"",
                        Verb = "runas"
                    }
                })
                {
                    process.Start();
                    // The exit code is not read, so the IsServiceInstalled check below is the only
                    // success test.
                    process.WaitForExit();
                }

                if (!IsServiceInstalled())
                {
                    throw new Exception("El servicio no se a instalado correctamente.\nFavor de reintentar.");
                }
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        public static void UninstallService()
        {
            try
            {
                if (!IsServiceInstalled())
                {
                    throw new Exception("El servicio de GaltaRelService no está instalado en su sistema.");
                }

                using (Process process = new Process()
                {
                    StartInfo = new ProcessStartInfo
                    {
                        WindowStyle = ProcessWindowStyle.Hidden,
                        FileName = "cmd.exe",
                        Arguments = $"/C sc delete {ServiceName}",
                        Verb = "runas"
                    }
                })
                {
                    process.Start();
                    process.WaitForExit();
                }

                // sc delete on a running service only marks it for deletion, so the service still
                // resolves and this check throws until it stops.
                if (IsServiceInstalled())
                {
                    throw new Exception("Servicio no se ha desinstalado correctamente.\nFavor de reintentar.");
                }
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        public static void StartService()
        {
            try
            {
                if (!IsServiceInstalled())
                {
                    throw new Exception("El servicio de GaltaRelService no está instalado en su sistema.");
                }

                using (Process process = new Process()
                {
                    StartInfo = new ProcessStartInfo
                    {
                        WindowStyle = ProcessWindowStyle.Hidden,
                        FileName = "cmd.exe",
                        Arguments = $"/C sc start {ServiceName}",
                        Verb = "runas"
                    }
                })
                {
                    process.Start();
                    // sc start can return while the service is still starting, so callers that
                    // need it running must poll IsServiceRunning.
                    process.WaitForExit();
                }
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        public static void StopService()
        {
            try
            {
                if (!IsServiceInstalled())
                {
                    throw new Exception("El servicio de GaltaRelService no está instalado en su sistema.");
                }

                using (Process process = new Process()
                {
                    StartInfo = new ProcessStartInfo
                    {
                        WindowStyle = ProcessWindowStyle.Hidden,
                        FileName = "cmd.exe",
                        Arguments = $"/C sc stop {ServiceName}",
                        Verb = "runas"
                    }
                })
                {
                    process.Start();
                    process.WaitForExit();
                }
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        public static bool IsServiceRunning()
        {
            try
            {
                if (!IsServiceInstalled())
                {
                    throw new Exception("El servicio de GaltaRelService no está instalado en su sistema.");
                }

                // Only the Running state returns true; StartPending, Paused and others return
                // false.
                using (var sc = new ServiceController(ServiceName))
                    return sc.Status == ServiceControllerStatus.Running;
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        public static bool IsServiceStopped()
        {
            try
            {
                if (!IsServiceInstalled())
                {
                    throw new Exception("El servicio de GaltaRelService no está instalado en su sistema.");
                }

                using (var sc = new ServiceController(ServiceName))
                    return sc.Status == ServiceControllerStatus.Stopped;
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        /// <summary>
        /// The ServiceController constructor does not look the service up; reading Status does, and
        /// it throws when the name is unknown. Any exception, including one from lack of access,
        /// yields false here.
        /// </summary>
        public static bool IsServiceInstalled()
        {
            try
            {
                using (var sc = new ServiceController(ServiceName))
                {
                    var status = sc.Status;
                }

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
