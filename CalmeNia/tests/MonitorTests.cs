/*
 * Runs each monitor against a test folder, HTTP-served catalogs and zips, and a stub products
 * service, then reads back the XML files the monitor wrote. Each fact seeds Installations.xml and
 * the per-licence product and notification files, starts a monitor, and waits with Updater.WaitFor
 * for a visible result. It then stops the monitor before asserting, since Stop waits for a running
 * pass. The last fact runs the built service under mono-service and follows its UpdateService log.
 */
using CalmeNia.Business.Monitors;
using CalmeNia.Business.Persistence;
using CalmeNia.Classes;
using CalmeNia.Entities;
using CalmeNia.Entities.Notification;
using CalmeNia.Entities.Response;
using CalmeNia.Enums;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using Xunit;

namespace CalmeNia.Tests
{
    public class MonitorTests
    {
        /// <summary>
        /// Each fact gets a fresh instance, so Updater.Reset runs before every one.
        /// </summary>
        public MonitorTests() => Updater.Reset();

        /// <summary>
        /// Every installation uses licence LIC-1, the licence whose per-licence files the facts
        /// seed.
        /// </summary>
        private static Instance Installation(string name, params Module[] modules)
        {
            var instance = new Instance { License = "LIC-1", NameInstallation = name };
            instance.Modules.AddRange(modules);
            return instance;
        }

        [Fact]
        public void CheckModuleVersions_FlagsNewerProductsAndAsksTheLicenceServiceForApprovedOrCriticalOnes()
        {
            // Installations.xml supplies GlobalProperties.Licenses, so this module-less
            // installation makes LIC-1 the licence that is checked.
            new Instances().Save(new List<Instance> { Installation("Matriz") });
            new ProductsInDisk().Save(new List<ProductInDisk> { new ProductInDisk { Name = "GaltaRel", Version = "1.0.0.0" } });
            new ProductsInDisk().Save(new[] { "Nomina", "Bancos", "Contabilidad", "Almacen" }.Select(x => new ProductInDisk { Name = x, Version = "1.0.0" }).ToList(), "LIC-1");
            new UpdateNotification().Save(new List<UpdateNotificationInfo> { new UpdateNotificationInfo { License = "LIC-1", ModuleName = "Contabilidad", NotificationStatus = NotificationStatus.APPROVED } }, "LIC-1");

            var folder = Updater.NewFolder();
            // Against the installed 1.0.0: Nomina is newer, Bancos is newer and critical,
            // Contabilidad 1.10.0 is newer because 10 is compared with 0 as a number, and Almacen
            // is equal.
            Updater.Write(Path.Combine(folder, "Modulos.xml"), new List<Product>
            {
                new Product { Name = "Nomina", Version = "1.1.0" },
                new Product { Name = "Bancos", Version = "1.1.0", UpdateType = UpdateType.Critical },
                new Product { Name = "Contabilidad", Version = "1.10.0" },
                new Product { Name = "Almacen", Version = "1.0.0" },
            });

            using (var catalog = Served.Files(folder))
            using (var licences = Served.ProductsService())
            {
                // Both endpoints are read from Settings, so overriding them here points the
                // monitor at the local servers.
                Properties.Settings.Default["ModulosUrl"] = catalog.Url + "Modulos.xml";
                Properties.Settings.Default["CalmeNia_ServiceProducts_Service"] = licences.Url + "Service.asmx";
                var monitor = new CheckModuleVersions();
                monitor.Start();
                // Waits until a product is flagged; Stop then lets a pass still running finish
                // before the files are read.
                Updater.WaitFor(() => new ProductsInDisk().Deserialize("LIC-1").Any(x => x.HasUpdate));
                monitor.Stop();
            }

            var products = new ProductsInDisk().Deserialize("LIC-1").ToDictionary(x => x.Name);
            // Only the three newer catalog versions are flagged; an equal version is not.
            Assert.Equal(new[] { true, true, true, false }, new[] { "Nomina", "Bancos", "Contabilidad", "Almacen" }.Select(x => products[x].HasUpdate));
            Assert.All(products.Values, x => Assert.Equal("1.0.0", x.Version));

            var notices = new UpdateNotification().Deserialize("LIC-1").ToDictionary(x => x.ModuleName, x => x.NotificationStatus);
            Assert.Equal(NotificationStatus.PENDING, notices["Nomina"]);
            Assert.Equal(NotificationStatus.APPROVED, notices["Contabilidad"]);
            Assert.False(notices.ContainsKey("Bancos"));
            // The service's own record gets OldVersion set to the version it held before the pass.
            Assert.Equal("1.0.0.0", new ProductsInDisk().Deserialize().Single(x => x.Name == "GaltaRel").OldVersion);
        }

        [Fact]
        public void CheckUpdateModule_UpdatesEveryStoppedModuleAndMarksTheRunningOnes()
        {
            // Nomina.exe here holds the text 1.0.0, so the copy from the zip can be checked by its
            // content.
            var stopped = Updater.NewFolder();
            File.WriteAllText(Path.Combine(stopped, "Nomina.exe"), "1.0.0");
            var nomina = new Module { Name = "Nomina", Version = "1.0.0", ProcessStatus = ProcessStatus.STOPED, FilesPath = stopped, Executables = { new Executable { Name = "Nomina", ExecutableType = ExecutableType.Exe } } };
            // Bancos has no product record, so the pass leaves it STOPED.
            var bancos = new Module { Name = "Bancos", Version = "1.0.0", ProcessStatus = ProcessStatus.STOPED };
            var running = new Module { Name = "Nomina", Version = "1.0.0", ProcessStatus = ProcessStatus.RUNNING, FilesPath = Updater.NewFolder() };
            // Order matters for the index-based asserts: Matriz holds Bancos then Nomina, Sucursal
            // holds the running Nomina, and Bodega holds only Bancos.
            new Instances().Save(new List<Instance> { Installation("Matriz", bancos, nomina), Installation("Sucursal", running), Installation("Bodega", new Module { Name = "Bancos", Version = "1.0.0" }) });
            // Both modules are approved; only Nomina's approval is used up by the update.
            new UpdateNotification().Save(new[] { "Bancos", "Nomina" }.Select(x => new UpdateNotificationInfo { License = "LIC-1", ModuleName = x, NotificationStatus = NotificationStatus.APPROVED }).ToList(), "LIC-1");

            var folder = Updater.NewFolder();
            using (var zip = ZipFile.Open(Path.Combine(folder, "Nomina.zip"), ZipArchiveMode.Create))
            {
                using (var writer = new StreamWriter(zip.CreateEntry("Nomina.exe").Open()))
                    writer.Write("1.1.0");
                // The DLL entries are this test assembly, which contains CLS_Execute, the CHK
                // plug-in.
                zip.CreateEntryFromFile(GetType().Assembly.Location, "NominaCore.dll");
                zip.CreateEntryFromFile(GetType().Assembly.Location, "Idiomas/NominaCore.dll");
            }
            // An earlier update left a subfolder where the zip is extracted.
            Directory.CreateDirectory(Path.Combine(GlobalProperties.RootDownloadPath, "Nomina", "Idiomas"));
            // The zip's Idiomas entry is extracted onto this existing file.
            File.WriteAllText(Path.Combine(GlobalProperties.RootDownloadPath, "Nomina", "Idiomas", "NominaCore.dll"), "1.0.0");

            using (var served = Served.Files(folder))
            {
                new ProductsInDisk().Save(new List<ProductInDisk>
                {
                    new ProductInDisk
                    {
                        // Staged update from 1.0.0 to 1.1.0 with CHK enabled, downloading the
                        // served zip.
                        Name = "Nomina", Version = "1.1.0", OldVersion = "1.0.0", HasUpdate = true, ExecuteCHK = true, DownloadURL = served.Url + "Nomina.zip",
                        Files = { new ProductFile { Name = "Nomina.exe" }, new ProductFile { Name = "NominaCore.dll" } },
                        OldFiles = { new ProductFile { Name = "Nomina.exe" } },
                    }
                }, "LIC-1");
                var monitor = new CheckUpdateModule();
                monitor.Start();
                Updater.WaitFor(() => Updater.Read(Path.Combine(Updater.Folder, "Installations.xml")).Contains("<ProcessStatus>UPDATE</ProcessStatus>"));
                monitor.Stop();
            }

            var installations = new Instances().Deserialize();
            Assert.Equal("UPDATED 1.1.0", $"{installations[0].Modules[1].ProcessStatus} {installations[0].Modules[1].Version}");
            Assert.Equal(ProcessStatus.STOPED, installations[0].Modules[0].ProcessStatus);
            Assert.Equal("1.1.0", File.ReadAllText(Path.Combine(stopped, "Nomina.exe")));
            // The backup name has a varying suffix after the underscore, so it is found by pattern
            // and must be unique; it holds the old exe.
            using (var backup = ZipFile.OpenRead(Directory.GetFiles(Path.Combine(stopped, "Versions", "1.0.0"), "Nomina-1.0.0_*.zip").Single()))
            using (var reader = new StreamReader(backup.GetEntry("Nomina.exe").Open()))
                Assert.Equal("1.0.0", reader.ReadToEnd());
            // CLS_Execute logs its Args to CHK.log, which shows the CHK step ran.
            Assert.Contains("NASA XXXX CHK_SATPROCESS_PROJECTS", File.ReadAllText(Path.Combine(Updater.Folder, "Logs", "CHK.log")));
            // Nomina's approval was removed after its update; the Bancos approval stays.
            Assert.Equal("Bancos", new UpdateNotification().Deserialize("LIC-1").Single().ModuleName);
            // A running module is only marked UPDATE, and its folder stays empty.
            Assert.Equal(ProcessStatus.UPDATE, installations[1].Modules[0].ProcessStatus);
            Assert.False(File.Exists(Path.Combine(installations[1].Modules[0].FilesPath, "Nomina.exe")));

            // Once Sucursal stops, a pass updates it, and the next clears HasUpdate though Bodega lacks Nomina.
            Assert.True(new ProductsInDisk().Deserialize("LIC-1").Single().HasUpdate);
            // Marking Sucursal as stopped lets the next passes update it.
            installations[1].Modules[0].ProcessStatus = ProcessStatus.STOPED;
            new Instances().Save(installations);
            // A 200 ms interval lets both passes run within the wait.
            var again = new CheckUpdateModule { Interval = TimeSpan.FromMilliseconds(200) };
            again.Start();
            // The per-licence list is read as raw XML until HasUpdate is serialized as false.
            Updater.WaitFor(() => Updater.Read(Path.Combine(Updater.Folder, "ProductsByLicense", "LIC-1", "Productos_Instalados.xml")).Contains("<HasUpdate>false</HasUpdate>"));
            again.Stop();
            var sucursal = new Instances().Deserialize()[1].Modules[0];
            Assert.Equal("UPDATED 1.1.0", $"{sucursal.ProcessStatus} {sucursal.Version}");
            Assert.False(new ProductsInDisk().Deserialize("LIC-1").Single().HasUpdate);
        }

        [Fact]
        public void CheckUpdateService_LogsAFailedPassAndAsksForTheSelfUpdateOnTheNext()
        {
            // A version that cannot be parsed makes the pass throw; BaseMonitor logs it under the
            // class name in the default GaltaRelService.log.
            new ProductsInDisk().Save(new List<ProductInDisk> { new ProductInDisk { Name = "GaltaRel", Version = "dos" } });
            GlobalProperties.ServiceStatus = ServiceStatus.RUNNING;
            var monitor = new CheckUpdateService { Interval = TimeSpan.FromMilliseconds(200) };
            monitor.Start();

            Updater.WaitFor(() => Updater.Read(Path.Combine(Updater.Folder, "Logs", "GaltaRelService.log")).Contains("CheckUpdateService"));
            Assert.Equal(ServiceStatus.RUNNING, GlobalProperties.ServiceStatus);

            // A valid version that the next pass reads as newer than the running service.
            new ProductsInDisk().Save(new List<ProductInDisk> { new ProductInDisk { Name = "GaltaRel", Version = "1.0.0.1" } });
            Updater.WaitFor(() => GlobalProperties.ServiceStatus == ServiceStatus.UPDATE);
            monitor.Stop();
            Assert.Equal(ServiceStatus.UPDATE, GlobalProperties.ServiceStatus);
        }

        [Fact]
        public void Service_StartedByMonoService_WritesTheSelfUpdateScript()
        {
            // A newer record for the service itself triggers the self-update once the service
            // runs.
            new ProductsInDisk().Save(new List<ProductInDisk> { new ProductInDisk { Name = "GaltaRel", Version = "9.0.0.0" } });
            var bin = AppDomain.CurrentDomain.BaseDirectory;
            var script = Path.Combine(bin, "Scripts", "StartGaltaRelService.vbs");
            var log = Path.Combine(Updater.Folder, "Logs", "UpdateService.log");

            // A script that cannot be written is not scheduled.
            File.Delete(script);
            // A folder at the script's path makes the write fail; CreateUpdateScript rethrows, so
            // StartUpdate skips both the task and the stop.
            Directory.CreateDirectory(script);
            RunService(bin, log, "Create Scripts...");
            Directory.Delete(script);
            Assert.DoesNotContain("Create Schedule Task...", File.ReadAllText(log));

            File.Delete(log);
            RunService(bin, log, "Create Schedule Task...");
            var text = File.ReadAllText(script);
            // Quotes around the service name are doubled, as inside a VBScript string.
            Assert.Contains("sc stop \"\"GaltaRelService\"\"", text);
            // The source is the service module's download folder with a wildcard; the destination
            // is the binaries folder.
            Assert.Contains($"\"{Path.Combine(GlobalProperties.RootDownloadPath, "GaltaRel")}\\*\", \"{bin}\"", text);
            // There is no Task Scheduler here, so nothing would start the service again: it is not stopped.
            Assert.DoesNotContain("Stop Service...", File.ReadAllText(log));
        }

        /// <summary>
        /// Launches the built service under mono-service, waits until its log shows the step, then
        /// gives it two more seconds to log later steps before killing it if it is still running.
        /// </summary>
        private static void RunService(string bin, string log, string step)
        {
            var lockFile = Path.Combine(Updater.NewFolder(), "service.lock");
            // WaitForExit only waits for the launcher; the service keeps running and is followed
            // through its log and its lock file.
            Process.Start("mono-service", $"-l:{lockFile} -d:{bin} GaltaRelService.exe").WaitForExit();
            Updater.WaitFor(() => Updater.Read(log).Contains(step));
            System.Threading.Thread.Sleep(2000);
            // The service may have ended by itself: TaskService ends the process here (no Task Scheduler).
            foreach (var service in Process.GetProcesses().Where(x => File.Exists(lockFile) && x.Id.ToString() == File.ReadAllText(lockFile).Trim()))
            {
                service.Kill();
                // Kill does not wait, so this waits until the process has left the process list.
                Updater.WaitFor(() => Process.GetProcesses().All(x => x.Id != service.Id));
            }
        }
    }
}
