/*
 * Stores Instance records as XML in an Updater folder under the common application data directory.
 * The constructor creates that folder and fixes the default file, Installations.xml. The
 * parameterless Save and Deserialize both use that file. The Save overload that takes a file name
 * writes to another file in the same folder, which Deserialize does not read.
 */
using CalmeNia.Entities;
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace CalmeNia.Business.Persistence
{
    /// <summary>
    /// XML store of installation records in the common application data folder.
    /// </summary>
    public class Instances
    {
        private string InstallationFilePath;
        private string InstallationFileFullNamePath;
        private string InstallationFileName = "Installations.xml";

        public Instances()
        {
            var wPathCommonApplicationData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

            // The folder is created here, so each Save can open its writer without checking that
            // the directory exists.
            InstallationFilePath = Path.Combine(wPathCommonApplicationData, "Minetra", "Updater");

            if (!Directory.Exists(InstallationFilePath))
                Directory.CreateDirectory(InstallationFilePath);

            InstallationFileFullNamePath = Path.Combine(InstallationFilePath, InstallationFileName);
        }

        /// <summary>
        /// fileName is relative to the Updater folder; an existing file is overwritten.
        /// </summary>
        public void Save(List<Instance> installations, string fileName)
        {
            try
            {
                // StreamWriter creates or truncates the target, so the file is fully replaced and
                // a list of zero items still leaves a file behind.
                using (StreamWriter writer = new StreamWriter(Path.Combine(InstallationFilePath, fileName)))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(List<Instance>));
                    serializer.Serialize(writer, installations);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        public void Save(List<Instance> installations)
        {
            try
            {
                using (StreamWriter writer = new StreamWriter(InstallationFileFullNamePath))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(List<Instance>));
                    serializer.Serialize(writer, installations);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// A missing file gives an empty list; a malformed file throws.
        /// </summary>
        public List<Instance> Deserialize()
        {
            try
            {
                // Checking File.Exists first makes a first run read as no records instead of
                // failing. Unlike the products and notification stores, a locked file is not
                // retried here.
                if (!File.Exists(InstallationFileFullNamePath))
                    return new List<Instance>();

                using (StreamReader reader = new StreamReader(InstallationFileFullNamePath))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(List<Instance>));
                    return (List<Instance>)serializer.Deserialize(reader);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
