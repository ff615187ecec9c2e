/*
 * Checks the file-backed stores of CalmeNia.Business.Persistence and the static MonitoredProducts
 * registry. Each store is written by one instance and read back by a fresh one, so the assertions
 * see what reached the shared Updater folder rather than what stayed in memory. Instances and
 * ProductsInDisk keep a default file plus extra files chosen by a file name or licence argument.
 * UpdateNotification records a pending notice the first time it is asked about a module, and
 * allows the install only once that notice is approved.
 */
using CalmeNia.Business.ModulesUpdate;
using CalmeNia.Business.Persistence;
using CalmeNia.Entities;
using CalmeNia.Entities.Response;
using CalmeNia.Enums;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Xunit;

namespace CalmeNia.Tests
{
    public class PersistenceTests
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so each test starts with no Updater folder;
        /// MonitoredProducts is static and is not cleared here.
        /// </summary>
        public PersistenceTests() => Updater.Reset();

        [Fact]
        public void Instances_RoundTripTheInstallationsFile()
        {
            var store = new Instances();
            // An absent file reads as an empty list, not as null or an exception.
            Assert.Empty(store.Deserialize());

            store.Save(new List<Instance>
            {
                new Instance { License = "LIC-1", NameInstallation = "Matriz", FolderPathInstallation = "/opt/matriz",
                    Modules = { new Module { Name = "Nomina", Version = "1.0.0", ProcessStatus = ProcessStatus.STOPED, Executables = { new Executable { Name = "Nomina", ExecutableType = ExecutableType.Service } } } } }
            });
            // A file-name argument writes a separate file in the Updater folder and leaves the
            // default one alone, so the read below still finds Matriz.
            store.Save(new List<Instance>(), "Copia.xml");

            var read = new Instances().Deserialize();
            Assert.Equal("Matriz", read[0].NameInstallation);
            Assert.Equal(ProcessStatus.STOPED, read[0].Modules[0].ProcessStatus);
            Assert.Equal(ExecutableType.Service, read[0].Modules[0].Executables[0].ExecutableType);
            Assert.True(File.Exists(Path.Combine(Updater.Folder, "Copia.xml")));
        }

        [Fact]
        public void ProductsInDisk_KeepsTheSharedAndEachLicenceFileApart()
        {
            new ProductsInDisk().Save(new List<ProductInDisk> { new ProductInDisk { Name = "GaltaRel", Version = "2.0.0.0" } });
            new ProductsInDisk().Save(new List<ProductInDisk> { new ProductInDisk { Name = "Nomina", Version = "1.1.0", HasUpdate = true, Files = { new ProductFile { Name = "Nomina.exe" } } } }, "LIC-1");

            Assert.Equal("GaltaRel", new ProductsInDisk().Deserialize().Single().Name);
            var licence = new ProductsInDisk().Deserialize("LIC-1").Single();
            Assert.True(licence.HasUpdate);
            Assert.Equal("Nomina.exe", licence.Files.Single().Name);
            // A licence with no file of its own gives an empty list.
            Assert.Empty(new ProductsInDisk().Deserialize("LIC-2"));
        }

        [Fact]
        public void CanBeInstallUpdate_RecordsAPendingNoticeThenAnswersTheApproval()
        {
            var notices = new UpdateNotification();
            Assert.False(notices.CanBeInstallUpdate("Nomina", "LIC-1"));

            var saved = new UpdateNotification().Deserialize("LIC-1");
            Assert.Equal(NotificationStatus.PENDING, saved.Single().NotificationStatus);
            // Asked again with another letter case, the store keeps its one notice instead of
            // adding a second.
            Assert.False(notices.CanBeInstallUpdate("NOMINA", "LIC-1"));
            Assert.Single(new UpdateNotification().Deserialize("LIC-1"));

            // The same query answers true only after the notice is saved back as APPROVED under
            // its licence.
            saved[0].NotificationStatus = NotificationStatus.APPROVED;
            notices.Save(saved, "LIC-1");
            Assert.True(notices.CanBeInstallUpdate("Nomina", "LIC-1"));
        }

        [Fact]
        public void MonitoredProducts_FindsByExactName()
        {
            var product = new Product { Name = "Nomina" };
            MonitoredProducts.Add(product);

            Assert.Same(product, MonitoredProducts.FindByName("Nomina"));
            Assert.True(MonitoredProducts.Exist(new Product { Name = "Nomina" }));
            // Unlike the notices, this lookup is case-sensitive.
            Assert.False(MonitoredProducts.Exist("nomina"));

            MonitoredProducts.Remove(product);
            Assert.False(MonitoredProducts.Exist("Nomina"));
        }
    }
}
