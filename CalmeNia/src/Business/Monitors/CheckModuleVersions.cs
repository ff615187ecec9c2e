/*
 * One monitor pass that marks installed products as having an update and, where allowed, rewrites
 * their records so the new version's files are ready to be fetched. First it rewrites the shared
 * product file with a single fresh entry for the root service module. Then, for each license, it
 * loads that license's product list, compares each catalog product's version with the installed
 * one and, for critical updates or approved non-critical ones, checks license rights with the
 * product web service before replacing version, files and executables. Each license's list is
 * saved back, and base.Process always runs at the end.
 */
using CalmeNia.Business.ModulesUpdate;
using CalmeNia.Business.Persistence;
using CalmeNia.Business.VerifyModules;
using CalmeNia.Classes;
using CalmeNia.Classes.Logs;
using CalmeNia.Entities;
using CalmeNia.Entities.Response;
using CalmeNia.Enums;
using CalmeNia.ServiceProducts;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace CalmeNia.Business.Monitors
{
    public class CheckModuleVersions : BaseMonitor
    {
        private CheckProductsBase _VerifyProducts;
        public CheckModuleVersions()
        {
            _VerifyProducts = new CheckUpdateProductsFile();
        }
        protected override void Process()
        {
            try
            {
                System.Diagnostics.Trace.WriteLine("Monitoreando Version de Productos");
                // Waits 5 seconds on every pass before reading the catalog.
                Thread.Sleep(5000);
                List<Product> products = _VerifyProducts.GetProducts();

                ProductsInDisk productsInDisk = new ProductsInDisk();
                UpdateNotification updateNotification = new UpdateNotification();
                #region Obtener el producto raiz
                // Read from the shared file, because this instance has not yet been pointed at a
                // license folder. Save without a license then overwrites that shared file with
                // only this one entry, old values equal to current ones and the download flags
                // cleared.
                var productInDiskSystem = productsInDisk.Deserialize().Find(x => x.Name.Equals(GlobalProperties.ServiceModule.Name, StringComparison.OrdinalIgnoreCase));
                if (productInDiskSystem != null)
                {
                    var list = new List<ProductInDisk>() { new ProductInDisk()
                        {
                                Name = productInDiskSystem.Name,
                                OldVersion = productInDiskSystem.Version,
                                OldFiles = productInDiskSystem.Files,
                                Files = productInDiskSystem.Files,
                                Version = productInDiskSystem.Version,
                                DownloadURL = productInDiskSystem.DownloadURL,
                                Executables = productInDiskSystem.Executables,
                                ExecuteCHK = productInDiskSystem.ExecuteCHK,
                                IsDownload = false,
                                IsExtracted = false,
                        },
                    };

                    productsInDisk.Save(list);
                }
                #endregion

                #region Obtener versiones por licencia
                // Deserialize(license) repoints the same ProductsInDisk instance, and the Save
                // below writes back to that same license file.
                foreach (string license in GlobalProperties.Licenses)
                {
                    var productInDisk = productsInDisk.Deserialize(license);

                    foreach (Product iProduct in products)
                    {
                        var productExist = productInDisk.Find(x => x.Name.Equals(iProduct.Name, StringComparison.OrdinalIgnoreCase));

                        if (productExist is null)
                            continue;

                        // A product already flagged is skipped, so a newer catalog version does
                        // not overwrite a pending one until HasUpdate is false again.
                        if (productExist.HasUpdate)
                            continue;

                        // Version compares numerically by component: installed "1.9.0" against
                        // catalog "1.10.0" gives true, where a string comparison would not. A
                        // malformed version throws, ending the pass with later licenses unsaved.
                        var catalogVersion = new Version(iProduct.Version);

                        var installedVersion = new Version(productExist.Version);

                        // The flag is saved even when the record is not rewritten below, so the
                        // check above skips this product on later passes.
                        productExist.HasUpdate = installedVersion < catalogVersion;

                        if (!productExist.HasUpdate)
                            continue;

                        #region Actualizaciones automaticas y manuales
                        //Notificacion Criticas
                        if (iProduct.UpdateType == UpdateType.Critical)
                        {
                            // Permission is checked against the installed version, because the
                            // record is still unchanged at this point.
                            if (HasPermission(license, productExist))
                            {
                                if (productExist.HasUpdate)
                                {

                                    // The installed version and files move into the Old fields, so
                                    // UpdateModule backs up OldFiles and copies the new Files.
                                    productExist.OldVersion = productExist.Version;
                                    productExist.OldFiles = productExist.Files;
                                    productExist.Files = iProduct.Files;
                                    productExist.Version = iProduct.Version;
                                    productExist.DownloadURL = iProduct.DownloadURL;
                                    productExist.Executables = iProduct.Executables;
                                    productExist.ExecuteCHK = iProduct.ExecuteCHK;
                                    productExist.IsDownload = false;
                                    productExist.IsExtracted = false;
                                }
                            }
                        }
                        else //Notificacion NO Criticas
                        {
                            if (updateNotification.CanBeInstallUpdate(productExist.Name, license))
                            {
                                if (HasPermission(license, productExist))
                                {
                                    if (productExist.HasUpdate)
                                    {

                                        productExist.OldVersion = productExist.Version;
                                        productExist.OldFiles = productExist.Files;
                                        productExist.Files = iProduct.Files;
                                        productExist.Version = iProduct.Version;
                                        productExist.DownloadURL = iProduct.DownloadURL;
                                        productExist.Executables = iProduct.Executables;
                                        productExist.ExecuteCHK = iProduct.ExecuteCHK;
                                        productExist.IsDownload = false;
                                        productExist.IsExtracted = false;
                                    }
                                }
                            }
                        }
                        #endregion
                    }

                    // Saved for every license, whether or not anything changed.
                    productsInDisk.Save(productInDisk, license);
                }
                #endregion
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                base.Process();
            }
        }
        /// <summary>
        /// Builds a new SOAP client with an auth header on each call. Returns true only when the
        /// license's product list contains an entry whose name and version both match the record,
        /// ignoring case, and false when the service returns null.
        /// </summary>
        private bool HasPermission(string license, ProductInDisk productInDisk)
        {
            ServiceProducts.Service wProductsService = new ServiceProducts.Service();
            wProductsService.AuthSoapHdValue = new AuthSoapHd()
            {
                UserName = "<SERVICE_USERNAME>",
                Password = "<SERVICE_PASSWORD>",
            };
            var products = wProductsService.GetProductos(license, 0);

            //Se valida si el servicio regreso productos para saber si la licencia tiene permisos
            if (products is null)
                    return false;

            return products.ToList().Find(x => x.Nombre.Equals(productInDisk.Name, StringComparison.OrdinalIgnoreCase) &&
                x.Version.Equals(productInDisk.Version, StringComparison.OrdinalIgnoreCase)) != null;
        }
    }
}
