/*
 * Holds a licensable application's id, localized name and device-serial flag, and loads or saves
 * them through a CyConfigCategory, whose item name serves as the id.
 */
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PrilaZo.Licensing
{
    public class LicenseDefinition
    {
        private string m_appId;
        private string m_appName;
        private bool m_deviceSerial;

        public LicenseDefinition()
        {
            m_appId = string.Empty;
            m_appName = string.Empty;
            m_deviceSerial = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LicenseDefinition"/> class.
        /// </summary>
        /// <param name="appId">The application id.</param>
        /// <param name="appName">The localized name.</param>
        /// <param name="deviceSerial">if set to <c>true</c> [device serial].</param>
        public LicenseDefinition(string appId, string appName, bool deviceSerial)
        {
            m_appId = appId;
            m_appName = appName;
            m_deviceSerial = deviceSerial;
        }

        public string AppId
        {
            get => m_appId;
        }

        public string AppName
        {
            get => m_appName;
        }

        public virtual bool DeviceSerial
        {
            get => m_deviceSerial;
        }

        /// <summary>
        /// Reads LocalizedName with the fallback "- unknown -" and DeviceSerial with the fallback
        /// false. Returns true only when the item name is non-empty, but all three fields are
        /// overwritten even when it returns false.
        /// </summary>
        public virtual bool ReadFromConfigCategory(CyConfigCategory configCategory)
        {
            m_appId = configCategory.ItemName;
            m_appName = configCategory.GetValue<string>("LocalizedName", "- unknown -");
            m_deviceSerial = configCategory.GetValue<bool>("DeviceSerial", false);
            return string.IsNullOrEmpty(m_appId) == false;
        }

        /// <summary>
        /// Sets the three values and then persists the category's whole configuration. The return
        /// value is whatever PersistChanges reports.
        /// </summary>
        public virtual bool WriteToConfigCategory(CyConfigCategory configCategory)
        {
            configCategory.ItemName = m_appId;
            configCategory.SetValue("LocalizedName", m_appName);
            configCategory.SetValue("DeviceSerial", m_deviceSerial);
            return configCategory.Configuration.PersistChanges();
        }

        public override string ToString()
        {
            return m_appId;
        }
    }
}
