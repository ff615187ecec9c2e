using CalmeNia.Enums;
using System.Xml.Serialization;

namespace CalmeNia.Entities.Notification
{
    public class UpdateNotificationInfo
    {
        public string License { get; set; }
        public string ModuleName { get; set; }
        public NotificationStatus NotificationStatus { get; set; }
        public string Message { get; set; }

        /// <summary>
        /// A placeholder made by the window; it is not stored.
        /// </summary>
        [XmlIgnore]
        public bool InMemory { get; set; }
    }
}
