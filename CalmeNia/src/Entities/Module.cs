using CalmeNia.Entities.Notification;
using CalmeNia.Enums;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace CalmeNia.Entities
{
    public class Module
    {
        public string Name { get; set; }
        public string Version { get; set; }
        public ProcessStatus ProcessStatus { get; set; }
        public string UrlZip { get; set; }
        public string FilesPath { get; set; }
        public UpdateType UpdateType { get; set; }
        public List<Executable> Executables { get; set; } = new List<Executable>();

        /// <summary>
        /// Filled by the window from the licence's notifications file; Installations.xml does not
        /// store it.
        /// </summary>
        [XmlIgnore]
        public UpdateNotificationInfo UpdateNotificationInfo { get; set; }
    }
}
