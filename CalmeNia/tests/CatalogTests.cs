/*
 * Checks the catalog reader against a Modulos.xml served over HTTP from a temporary folder. The
 * expectations show GetProducts keeping the first entry of each name in file order, and
 * GetLastVersion matching names without regard to case and comparing versions as numbers, so
 * 10.0.0 beats 2.0.0 and NOMINA finds Nomina. An unknown name gives null. GetProduct matches the
 * name without regard to case and the version exactly.
 */
using CalmeNia.Business.VerifyModules;
using CalmeNia.Entities;
using CalmeNia.Entities.Response;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Xunit;

namespace CalmeNia.Tests
{
    public class CatalogTests
    {
        /// <summary>
        /// xUnit builds a new instance for each fact, so every fact starts after a reset.
        /// </summary>
        public CatalogTests() => Updater.Reset();

        [Fact]
        public void CheckUpdateProductsFile_ReadsTheCatalogFromTheUrlSetting()
        {
            var folder = Updater.NewFolder();
            Updater.Write(Path.Combine(folder, "Modulos.xml"), new List<Product>
            {
                new Product { Name = "Nomina", Version = "1.0.0" },
                new Product { Name = "Nomina", Version = "1.2.0" },
                new Product { Name = "Nomina", Version = "1.1.0" },
                new Product { Name = "Bancos", Version = "2.0.0", ExecuteCHK = true },
                new Product { Name = "Bancos", Version = "10.0.0" },
            });

            using (var served = Served.Files(folder))
            {
                Properties.Settings.Default["ModulosUrl"] = served.Url + "Modulos.xml";
                var catalog = new CheckUpdateProductsFile();

                Assert.Equal(new[] { "Nomina 1.0.0", "Bancos 2.0.0" }, catalog.GetProducts().Select(x => x.Name + " " + x.Version));
                Assert.Equal("1.2.0", catalog.GetLastVersion("NOMINA").Version);
                Assert.Equal("10.0.0", catalog.GetLastVersion("Bancos").Version);
                Assert.Null(catalog.GetLastVersion("Almacen"));
                Assert.True(catalog.GetProduct(new Module { Name = "bancos", Version = "2.0.0" }).ExecuteCHK);
                Assert.Null(catalog.GetProduct(new Module { Name = "Bancos", Version = "1.0.0" }));
            }
        }
    }
}
