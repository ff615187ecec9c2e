/*
 * Keeps one XML list of update notices per license and uses it to decide whether a non-critical
 * update may be installed. Deserialize(license) and Save(list, license) point the shared
 * FileFullNamePath field at that license's subfolder before handing off to the parameterless
 * overloads. Those overloads therefore act on whichever file the last license call chose, or on
 * the root file if none was made. CanBeInstallUpdate reads the license list, adds a PENDING notice
 * for a module it has not seen, writes the list back and reports whether the found notice is
 * APPROVED.
 */
using CalmeNia.Entities.Notification;
using CalmeNia.Enums;
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Xml.Serialization;

namespace CalmeNia.Business.Persistence
{
    /// <summary>
    /// Per-license XML store of update notices, which gate installation of non-critical updates.
    /// </summary>
    public class UpdateNotification
    {
        private string FilePath;
        /// <summary>
        /// This field is shared state: it starts at the root file and is overwritten by each call
        /// that takes a license, so one instance used for two licenses needs a license overload
        /// before each parameterless call.
        /// </summary>
        private string FileFullNamePath;
        private string FileName = "Notificaciones.xml";
        public UpdateNotification()
        {
            var wPathCommonApplicationData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

            FilePath = Path.Combine(wPathCommonApplicationData, "Minetra", "Updater", "Notificactions");

            if (!Directory.Exists(FilePath))
                Directory.CreateDirectory(FilePath);

            FileFullNamePath = Path.Combine(FilePath, FileName);
        }

        /// <summary>
        /// This moves the instance's target path to the license file.
        /// </summary>
        public void Save(List<UpdateNotificationInfo> updateNotifications, string license)
        {
            try
            {
                string LicensePath = Path.Combine(FilePath, license);

                if (!Directory.Exists(LicensePath))
                    Directory.CreateDirectory(LicensePath);

                FileFullNamePath = Path.Combine(LicensePath, FileName);

                Save(updateNotifications);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public void Save(List<UpdateNotificationInfo> updateNotifications)
        {
            try
            {
                // The writer truncates the existing file, so the whole stored list is replaced by
                // updateNotifications.
                using (StreamWriter writer = new StreamWriter(FileFullNamePath))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(List<UpdateNotificationInfo>));
                    serializer.Serialize(writer, updateNotifications);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        public List<UpdateNotificationInfo> Deserialize(string license)
        {
            try
            {
                // Unlike Save, this does not create the license folder. A missing folder only
                // makes File.Exists false, so an empty list comes back.
                string FilePathLicense = Path.Combine(FilePath, license);

                FileFullNamePath = Path.Combine(FilePathLicense, FileName);

                return Deserialize();
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Up to 10 one-second retries; a missing file gives an empty list.
        /// </summary>
        public List<UpdateNotificationInfo> Deserialize()
        {
            try
            {
                int numberOfRetries = 10;
                // i only advances in the catch, so a successful read or a missing file returns on
                // the first pass. Each failure, whether a locked or a malformed file, costs one
                // second, and the tenth failure falls through to the throw.
                for (int i = 1; i <= numberOfRetries; )
                {
                    try
                    {
                        if (!File.Exists(FileFullNamePath))
                            return new List<UpdateNotificationInfo>();

                        using (StreamReader reader = new StreamReader(FileFullNamePath))
                        {
                            XmlSerializer serializer = new XmlSerializer(typeof(List<UpdateNotificationInfo>));
                            return (List<UpdateNotificationInfo>)serializer.Deserialize(reader);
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
        /// Returns true only when a notice already exists and is APPROVED. Any error, including a
        /// failed save, gives false.
        /// </summary>
        public bool CanBeInstallUpdate(string nameProduct, string license)
        {
            try
            {
                var wUpdateNotifications = Deserialize(license);

                // Matching ignores case, so names that differ only in letter case share one
                // notice, and Find uses the first match if there are duplicates.
                var wNotificationFind = wUpdateNotifications.Find(x => x.ModuleName.Equals(nameProduct, StringComparison.OrdinalIgnoreCase));

                if (wNotificationFind == null)
                {
                    UpdateNotificationInfo wNotification = new UpdateNotificationInfo()
                    {
                        License = license,
                        ModuleName = nameProduct,
                        NotificationStatus = NotificationStatus.PENDING,
                        Message = "Actualización disponible"
                    };

                    // The new notice goes into the same list that is saved below, so the next call
                    // for this module finds it and returns its status instead of adding another.
                    wUpdateNotifications.Add(wNotification);
                }

                // Saved on every call, so a new module gets its PENDING notice written even though
                // the result is false.
                Save(wUpdateNotifications, license);

                // wNotificationFind is null for a new notice; the exception is caught and gives
                // false.
                return wNotificationFind.NotificationStatus.Equals(NotificationStatus.APPROVED);
            }
            catch (Exception)
            {
                // A read or write error therefore looks the same as a notice that is not approved
                // yet, and the caller simply leaves the update unstaged on this pass.
                return false;
            }
        }
    }
}
