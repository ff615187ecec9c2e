/*
 * Holds the catalog URL and the products service URL as application-scoped, read-only settings;
 * each falls back to its DefaultSettingValue when the config file has no entry.
 */
using System.Configuration;

namespace CalmeNia.Properties
{
    /// <summary>
    /// The service's settings, read from the applicationSettings of its config file.
    /// </summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        /// <summary>
        /// Synchronized wraps the single instance so monitor timer threads can read it at the same
        /// time.
        /// </summary>
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        [ApplicationScopedSetting]
        [DefaultSettingValue("https://updates.example/Downloads/GaltaRel/Modulos.xml")]
        public string ModulosUrl => (string)this["ModulosUrl"];

        [ApplicationScopedSetting]
        [DefaultSettingValue("http://localhost:8081/Service.asmx")]
        [SpecialSetting(SpecialSetting.WebServiceUrl)]
        public string CalmeNia_ServiceProducts_Service => (string)this["CalmeNia_ServiceProducts_Service"];
    }
}
