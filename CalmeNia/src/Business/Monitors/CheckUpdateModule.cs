/*
 * On each monitor pass, walks every license's on-disk product list and handles each product
 * flagged HasUpdate. It downloads the product's zip into RootDownloadPath and extracts it into a
 * folder named after the product. IsDownload and IsExtracted act as checkpoints, so a pass that
 * stops part way resumes at the step it reached. It then loads the installation instances: running
 * copies of the module are marked UPDATE, and stopped copies are updated through UpdateModule,
 * given the new version, and have their pending update notification removed. HasUpdate is cleared
 * only when no copy recorded in that pass has an older version, and base.Process runs whether or
 * not an error occurs.
 */
using CalmeNia.Business.ModulesUpdate;
using CalmeNia.Classes;
using CalmeNia.Classes.Logs;
using CalmeNia.Entities.Notification;
using CalmeNia.Enums;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Threading;
using CalmeNia.Business.Persistence;

namespace CalmeNia.Business.Monitors
{
    public class CheckUpdateModule : BaseMonitor
    {
        public CheckUpdateModule() { }

        protected override void Process()
        {
            try
            {
                Thread.Sleep(1000);
                Instances instances = new Instances();

                FileLog.Save("Actualizador de modulos ");

                // One repository object both reads each license's list and writes it back, so flag
                // changes on productInDisk persist only through the Save calls on the same
                // productsInDisks list.
                var ProductsInDiskRepository = new ProductsInDisk();
                // Holds one flag per installed copy of the current product, true when that copy's
                // version equals the on-disk version; it is cleared for every product before the
                // instance loop.
                List<bool> upToDate = new List<bool>();

                foreach (var license in GlobalProperties.Licenses)
                {
                    var productsInDisks = ProductsInDiskRepository.Deserialize(license);

                    foreach (var productInDisk in productsInDisks)
                        if (productInDisk.HasUpdate)
                        {
                            var destinationPath = GlobalProperties.RootDownloadPath;
                            // Example: Name "Abc" and Version "1.2.0" give
                            // RootDownloadPath\Abc_1.2.0.zip, the path the download writes and the
                            // extraction reads.
                            var destinationFullName = Path.Combine(destinationPath, productInDisk.Name + "_" + productInDisk.Version + ".zip");

                            if (!productInDisk.IsDownload)
                            {
                                FileLog.Save("Descargando [" + productInDisk.Name + "]", "CheckUpdateModule");
                                using (WebClient client = new WebClient())
                                {
                                    client.DownloadFileCompleted += new AsyncCompletedEventHandler(Client_DownloadFileCompleted);
                                    client.DownloadProgressChanged += new DownloadProgressChangedEventHandler(Client_DownloadProgressChanged);
                                    // The async download is blocked on synchronously, so the zip
                                    // is complete before extraction starts; the two event handlers
                                    // only write progress to the log.
                                    client.DownloadFileTaskAsync(productInDisk.DownloadURL, destinationFullName).GetAwaiter().GetResult();

                                    // This flag is written to disk only by the Save after
                                    // extraction or the Save at the end of the product, not right
                                    // here.
                                    productInDisk.IsDownload = true;
                                }
                            }

                            if (productInDisk.IsDownload && !productInDisk.IsExtracted)
                            {
                                productInDisk.FilesPath = Path.Combine(destinationPath, productInDisk.Name ?? "");
                                var filesPath = Path.Combine(destinationPath, productInDisk.Name ?? "");

                                if (!Directory.Exists(filesPath))
                                {
                                    Directory.CreateDirectory(filesPath);
                                }
                                FileLog.Save("Extrayendo [" + productInDisk.Name + "]", "CheckUpdateModule");

                                // The target folder is emptied first because
                                // ZipFile.ExtractToDirectory throws when a file it would write
                                // already exists, so a retry after a partial extraction would
                                // otherwise fail.
                                foreach (string file in Directory.GetFiles(filesPath))
                                {
                                    File.Delete(file);
                                }
                                foreach (string folder in Directory.GetDirectories(filesPath))
                                {
                                    Directory.Delete(folder, true);
                                }

                                ZipFile.ExtractToDirectory(destinationFullName, filesPath);
                                productInDisk.IsExtracted = true;
                                // Saving at once keeps both checkpoints, so a later failure in the
                                // instance loop does not repeat the download and extraction on the
                                // next pass.
                                ProductsInDiskRepository.Save(productsInDisks, license);
                            }

                            // Instances are re-read for every product, so statuses saved while
                            // handling an earlier product are seen here.
                            var installations = instances.Deserialize();
                            var updateNotification = new UpdateNotification();

                            // Notifications are cached per license and reloaded only when an
                            // instance's license differs from the cached one, so consecutive
                            // instances of one license share a single read.
                            List<UpdateNotificationInfo> notifications = null;
                            string notificationsLicense = string.Empty;
                            upToDate.Clear();
                            foreach (var iInstance in installations)
                            {
                                // The match is an exact, case-sensitive name comparison; instances
                                // without this module are skipped and add no flag to upToDate.
                                var module = iInstance.Modules.Find(x => x.Name.Equals(productInDisk.Name));
                                try
                                {
                                    if (module == null)
                                    {
                                        continue;
                                    }

                                    // The flag is taken before the update below changes
                                    // module.Version, so a copy updated in this pass still counts
                                    // as out of date and HasUpdate stays set until a later pass
                                    // sees the new version.
                                    upToDate.Add(productInDisk.Version == module.Version);

                                    // A copy in any status other than STOPED or UPDATED is set to
                                    // UPDATE and saved; UPDATED copies are left alone.
                                    if (!module.ProcessStatus.Equals(ProcessStatus.STOPED))
                                    {
                                        if (!module.ProcessStatus.Equals(ProcessStatus.UPDATED))
                                        {
                                            module.ProcessStatus = ProcessStatus.UPDATE;
                                            instances.Save(installations);
                                        }
                                    }
                                    // Only a copy already stopped gets updated; one just set to
                                    // UPDATE does not match here, so its update waits for a later
                                    // pass once its status reads STOPED.
                                    if (module.ProcessStatus.Equals(ProcessStatus.STOPED))
                                    {
                                        var update = new UpdateModule();
                                        update.StartUpdate(module, license); 

                                        module.ProcessStatus = ProcessStatus.UPDATED;
                                        module.Version = productInDisk.Version;
                                        // Status and version are saved right after the update,
                                        // before notification handling, so a failure there does
                                        // not undo the recorded update.
                                        instances.Save(installations);

                                        if (string.IsNullOrWhiteSpace(notificationsLicense) || notificationsLicense != iInstance.License)
                                        {
                                            notificationsLicense = iInstance.License;
                                            notifications = updateNotification.Deserialize(notificationsLicense);
                                        }

                                        // Removes the first pending notification whose ModuleName
                                        // equals the updated module's name, saves the list, and
                                        // stops; iModule itself is not used in the match.
                                        if (notifications.Any())
                                            foreach (var iModule in iInstance.Modules)
                                            {
                                                var notification = notifications.Find(x => x.ModuleName.Equals(module.Name));
                                                if (notification != null)
                                                {
                                                    notifications.Remove(notification);
                                                    updateNotification.Save(notifications, notificationsLicense);
                                                    break;
                                                }
                                            }
                                    }
                                }
                                catch (Exception e)
                                {
                                    // A failure here is logged and the loop moves on to the next
                                    // instance; the flag for this copy was already added to
                                    // upToDate.
                                    FileLog.Save("Update Fail [" + module.Name + "] in [" + iInstance.NameInstallation + "] : " + e.Message);
                                }
                            }

                            // True when every flag is true, which also holds when the list is
                            // empty because no instance has this module. Example: flags [true,
                            // false] give 2 versus 1, so HasUpdate stays set.
                            if (upToDate.Count == upToDate.Count(x => x))
                            {
                                productInDisk.HasUpdate = false;
                            }

                            ProductsInDiskRepository.Save(productsInDisks, license);
                        }
                }
            }
            catch (Exception e)
            {
                // The bare throw rethrows with the original stack after logging; the finally block
                // still runs.
                FileLog.Save("CheckUpdateModule.Process: " + e.Message);
                throw;
            }
            finally
            {
                base.Process();
            }
        }

        /// <summary>
        /// Logs each progress event raised by the blocking download in Process.
        /// </summary>
        private void Client_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            FileLog.Save($"Download Module: {e.ProgressPercentage}%");
        }

        private void Client_DownloadFileCompleted(object sender, AsyncCompletedEventArgs e)
        {
            FileLog.Save("Donwload Module Complete");
        }
    }
}
