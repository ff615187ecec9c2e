using CalmeNia.Business.Persistence;
using CalmeNia.Business.Service;
using CalmeNia.Entities;
using CalmeNia.Enums;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace CalmeNia.Classes
{
    public static class GlobalProperties
    {
        public static string ServiceName => ServiceManager.ServiceName;

        /// <summary>
        /// The service's own module; its new files are extracted under RootDownloadPath/GaltaRel.
        /// </summary>
        public static readonly Module ServiceModule = new Module()
        {
            Name = "GaltaRel",
            Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        };

        public static string RootDownloadPath
        {
            get
            {
                var wPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Minetra", "Updater", "Downloads");

                if (!Directory.Exists(wPath))
                    Directory.CreateDirectory(wPath);

                return wPath;
            }
        }

        /// <summary>
        /// Read from Installations.xml on each use, so a licence saved from the window reaches the
        /// running service.
        /// </summary>
        public static List<string> Licenses => new Instances().Deserialize().Select(x => x.License).Distinct().ToList();

        public static ServiceStatus ServiceStatus { get; set; }
    }
}
