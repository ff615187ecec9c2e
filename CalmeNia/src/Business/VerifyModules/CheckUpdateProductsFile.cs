/*
 * Downloads the product catalog XML from the configured URL into WebService\Modulos.xml under the
 * download root and deserializes it as a list of Product. Every public method downloads again
 * first. A failed download is only logged, so the method goes on to read whatever copy is already
 * on disk. GetProducts keeps the first entry per name and retries the read; GetLastVersion returns
 * the highest version for a name; GetProduct returns the exact name and version match.
 */
using CalmeNia.Classes.Logs;
using CalmeNia.Entities;
using CalmeNia.Entities.Response; 
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.IO;
using System.Xml.Serialization;
using CalmeNia.Classes;

namespace CalmeNia.Business.VerifyModules
{
    public class CheckUpdateProductsFile : CheckProductsBase
    {
        private readonly String FileFullName;
        private readonly String UrlFile = Properties.Settings.Default.ModulosUrl;

        public CheckUpdateProductsFile()
        { 
            // The folder is created here because WebClient.DownloadFile does not create missing
            // directories.
            var RootFolder = Path.Combine(GlobalProperties.RootDownloadPath, "WebService");
            if (!Directory.Exists(RootFolder))
            {
                Directory.CreateDirectory(RootFolder);
            }

            FileFullName = Path.Combine(RootFolder, "Modulos.xml");
        }

        public override List<Product> GetProducts()
        {
            try
            {
                using (WebClient client = new WebClient())
                {
                    try
                    {
                        client.DownloadFile(UrlFile , FileFullName);
                    }
                    catch (Exception e)
                    {
                        FileLog.Save("Download Productos: " + e.Message +" | " + UrlFile + " | " + FileFullName);
                    } 
                }

                //--- Deserealizar Archivo desde Disco
                for (int i = 1; i <= 10;)
                {
                    try
                    {
                        using (StreamReader reader = new StreamReader(FileFullName))
                        {
                            XmlSerializer xmlSerializer = new XmlSerializer(typeof(List<Product>));
                            var data = (List<Product>)xmlSerializer.Deserialize(reader);

                            var result = new List<Product>();
                            // GroupBy keeps the order of first appearance, and First takes the
                            // earliest listed entry, not the highest version: Abc 1.0 listed
                            // before Abc 2.0 keeps 1.0.
                            foreach (var item in data.GroupBy(x => x.Name))
                            {
                                result.Add(item.First());
                            }
                            return result;
                        }
                    }
                    catch (Exception)
                    {
                        i++;
                        System.Threading.Thread.Sleep(1000);
                    } 
                }

                throw new Exception("Se supero la cantidad de intentos");
            }
            catch (Exception)
            {
                throw;
            } 
        }
        public Product GetLastVersion(string productName)
        {
            List<Product> data;

            using (WebClient client = new WebClient())
            {
                try
                {
                    client.DownloadFile(UrlFile , FileFullName);
                }
                catch (Exception e)
                {
                    FileLog.Save("Download Productos: " + e.Message + " | " + UrlFile + " | " + FileFullName);
                }
            }

            using (StreamReader reader = new StreamReader(FileFullName))
            {
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(List<Product>));
                 data = (List<Product>)xmlSerializer.Deserialize(reader); 
            }

            // Names are compared case-insensitively and versions as System.Version, so 1.10 sorts
            // after 1.9; a version that does not parse throws, and no match returns null.
            var LastVersions = data.Where(x => x.Name.ToUpper().Equals(productName.ToUpper()))
            .OrderBy(x => new Version(x.Version)).ToList();

            return LastVersions.LastOrDefault();
        }
        public Product GetProduct(Module module)
        {
            List<Product> data;

            using (WebClient client = new WebClient())
            {
                try
                {
                    client.DownloadFile(UrlFile, FileFullName);
                }
                catch (Exception e)
                {
                    FileLog.Save("Download Productos: " + e.Message + " | " + UrlFile + " | " + FileFullName);
                }
            }

            using (StreamReader reader = new StreamReader(FileFullName))
            {
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(List<Product>));
                data = (List<Product>)xmlSerializer.Deserialize(reader);
            }

            // The name is compared case-insensitively but the version as an exact string, so "1.0"
            // does not match "1.0.0"; null when nothing matches.
            return data.Find(x => x.Name.ToUpper().Equals(module.Name.ToUpper()) && x.Version.Equals(module.Version));
        }
    }
}
