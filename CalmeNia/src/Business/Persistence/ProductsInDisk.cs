/*
 * Persists lists of ProductInDisk as XML: a shared file under
 * CommonApplicationData\Minetra\Updater and one file per license under
 * ProductsByLicense\<license>. The license overloads reassign ProductsFileFullNamePath before
 * delegating, so the instance keeps pointing at the last license used. A later call without a
 * license on the same instance reads or writes that license's file, not the shared one.
 */
using CalmeNia.Entities;
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Xml.Serialization;

namespace CalmeNia.Business.Persistence
{
    public class ProductsInDisk
    {
        private string ProductsFilePath;
        /// <summary>
        /// Starts as the shared file path and is overwritten by every license overload.
        /// </summary>
        private string ProductsFileFullNamePath;
        private string ProductsFileName = "Productos_Instalados.xml";
        public ProductsInDisk()
        {
            var wPathCommonApplicationData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

            ProductsFilePath = Path.Combine(wPathCommonApplicationData, "Minetra", "Updater");

            if (!Directory.Exists(ProductsFilePath))
                Directory.CreateDirectory(ProductsFilePath);

            ProductsFileFullNamePath = Path.Combine(ProductsFilePath, ProductsFileName);
        }

        /// <summary>
        /// StreamWriter replaces the whole file, so the list passed in becomes the entire stored
        /// content.
        /// </summary>
        public void Save(List<ProductInDisk> products)
        {
            try
            {
                using (StreamWriter writer = new StreamWriter(ProductsFileFullNamePath))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(List<ProductInDisk>));
                    serializer.Serialize(writer, products);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        public void Save(List<ProductInDisk> products, string license)
        {
            try
            {
                string LicensePath = Path.Combine(ProductsFilePath, "ProductsByLicense", license);

                if (!Directory.Exists(LicensePath))
                    Directory.CreateDirectory(LicensePath);

                ProductsFileFullNamePath = Path.Combine(LicensePath, ProductsFileName);

                Save(products);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// A missing file returns an empty list without retrying. Any read or XML error waits 1
        /// second and tries again, for at most 10 attempts, about 10 seconds, and then throws. The
        /// counter advances only in the catch block.
        /// </summary>
        public List<ProductInDisk> Deserialize()
        {
            try
            {
                int numberOfRetries = 10;
                for (int i = 1; i <= numberOfRetries; )
                {
                    try
                    {
                        if (!File.Exists(ProductsFileFullNamePath))
                            return new List<ProductInDisk>();

                        using (StreamReader reader = new StreamReader(ProductsFileFullNamePath))
                        {
                            XmlSerializer serializer = new XmlSerializer(typeof(List<ProductInDisk>));
                            return (List<ProductInDisk>)serializer.Deserialize(reader);
                        }
                    }
                    catch (Exception)
                    {
                        i++;
                        Thread.Sleep(1000);
                    }
                }
                throw new Exception("Se supero el numero de intentos");
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// The license folder is not created here, so an unknown license yields a missing file and
        /// an empty list.
        /// </summary>
        public List<ProductInDisk> Deserialize(string license)
        {
            try
            {
                string LicensePath = Path.Combine(ProductsFilePath, "ProductsByLicense", license);

                ProductsFileFullNamePath = Path.Combine(LicensePath, ProductsFileName);

                return Deserialize();
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
