using CalmeNia.Business.ModulesUpdate;
using CalmeNia.Classes;
using CalmeNia.Classes.Logs;
using CalmeNia.Enums;
using System;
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
                Instances save = new Instances();

                FileLog.Save("Actualizador de modulos ");

                var ProductsInDiskRepository = new ProductsInDisk();
                System.Collections.Generic.List<bool> downloadedAll = new System.Collections.Generic.List<bool>();

                foreach (var license in GlobalProperties.Licenses)
                {
                    var productsInDisks = ProductsInDiskRepository.Deserialize(license);

                    foreach (var productInDisk in productsInDisks)
                        if (productInDisk.HasUpdate)
                        {
                            var destinationPath = GlobalProperties.RootDownloadPath;
                            var destinationFullName = Path.Combine(destinationPath, productInDisk.Name + "_" + productInDisk.Version + ".zip");

                            if (!productInDisk.IsDownload)
                            {
                                FileLog.Save("Descargando [" + productInDisk.Name + "]", "CheckUpdateModule");
                                using (WebClient client = new WebClient())
                                {
                                    client.DownloadFileCompleted += new System.ComponentModel.AsyncCompletedEventHandler(Client_DownloadFileCompleted);
                                    client.DownloadProgressChanged += new DownloadProgressChangedEventHandler(Client_DownloadProgressChanged);
                                    client.DownloadFileTaskAsync(productInDisk.DownloadURL, destinationFullName).GetAwaiter().GetResult();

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
                                ProductsInDiskRepository.Save(productsInDisks, license);
                            }

                            var Instances_ = save.Deserialize();
                            var modulesInDisk = new UpdateNotification();

                            System.Collections.Generic.List<Entities.Notification.UpdateNotificationInfo> DataNoti = null;
                            string iLicence_ = string.Empty;
                            downloadedAll.Clear();
                            foreach (var iInstance in Instances_)
                            {
                                var module = iInstance.Modules.Find(x => x.Name.Equals(productInDisk.Name));
                                try
                                {
                                    if (module == null)
                                    {
                                        continue;
                                    }

                                    downloadedAll.Add(productInDisk.Version == module.Version);

                                    if (!module.ProcessStatus.Equals(ProcessStatus.STOPED))
                                    {
                                        if (!module.ProcessStatus.Equals(ProcessStatus.UPDATED))
                                        {
                                            module.ProcessStatus = ProcessStatus.UPDATE;
                                            save.Save(Instances_);
                                        }
                                    }
                                    if (module.ProcessStatus.Equals(ProcessStatus.STOPED))
                                    {
                                        var update = new UpdateModule();
                                        update.StartUpdate(module, license); 

                                        module.ProcessStatus = ProcessStatus.UPDATED;
                                        module.Version = productInDisk.Version;
                                        save.Save(Instances_);

                                        if (string.IsNullOrWhiteSpace(iLicence_) || iLicence_ != iInstance.License)
                                        {
                                            iLicence_ = iInstance.License;
                                            DataNoti = modulesInDisk.Deserialize(iLicence_);
                                        }

                                        if (DataNoti.Any())
                                            foreach (var iModule in iInstance.Modules)
                                            {
                                                var noti = DataNoti.Find(x => x.ModuleName.Equals(module.Name));
                                                if (noti != null)
                                                {
                                                    DataNoti.Remove(noti);
                                                    modulesInDisk.Save(DataNoti, iLicence_);
                                                    break;
                                                }
                                            }
                                    }
                                }
                                catch (Exception e)
                                {
                                    FileLog.Save("Update Fail [" + module.Name + "] in [" + iInstance.NameInstallation + "] : " + e.Message);
                                }
                            }

                            if (downloadedAll.Count == downloadedAll.Count(x => x))
                            {
                                productInDisk.HasUpdate = false;
                            }

                            ProductsInDiskRepository.Save(productsInDisks, license);
                        }
                }
            }
            catch (Exception e)
            {
                FileLog.Save("CheckUpdateModule.Process: " + e.Message);
                throw;
            }
            finally
            {
                base.Process();
            }
        }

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
