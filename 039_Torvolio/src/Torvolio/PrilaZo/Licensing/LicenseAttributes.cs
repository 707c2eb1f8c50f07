using System;
using System.Globalization;
using System.Xml;

namespace Torvolio.PrilaZo.Licensing
{
    /// <summary>
    /// What a licence file says, as LicenseHelper keeps it per application id: the file, the
    /// licensee (the attributes UserName, UserCompany and UserSerial of the root element), its
    /// expiration (attribute "expiration") and its type (attribute "type"); a trial or
    /// subscription licence is limited. Nothing here tells whether the licence is valid: that
    /// is the signature check of LicenseHelper.
    /// </summary>
    public class LicenseAttributes
    {
        public LicenseAttributes(string id, string path, string licenseContent)
        {
            this.id = id;
            this.path = path;
            this.expirationDate = DateTime.MaxValue;

            XmlDocument document = new XmlDocument();
            document.LoadXml(licenseContent);
            XmlElement root = document.DocumentElement;

            this.userName = root.GetAttribute("UserName");
            this.userCompany = root.GetAttribute("UserCompany");
            this.userSerial = root.GetAttribute("UserSerial");
            this.licenseType = root.GetAttribute("type");

            string expiration = root.GetAttribute("expiration");
            if (!string.IsNullOrEmpty(expiration))
            {
                this.expirationDate = XmlConvert.ToDateTime(expiration, XmlDateTimeSerializationMode.Unspecified);
            }
        }

        /// <summary>Gets the application id the licence is for.</summary>
        public string Id
        {
            get { return this.id; }
        }

        /// <summary>Gets the path of the licence file.</summary>
        public string Path
        {
            get { return this.path; }
        }

        public string UserName
        {
            get { return this.userName; }
        }

        public string UserCompany
        {
            get { return this.userCompany; }
        }

        public string UserSerial
        {
            get { return this.userSerial; }
        }

        /// <summary>Gets the type of the licence (e.g. "Trial", "Standard").</summary>
        public string LicenseType
        {
            get { return this.licenseType; }
        }

        /// <summary>Gets the day the licence ends, or DateTime.MaxValue.</summary>
        public DateTime ExpirationDate
        {
            get { return this.expirationDate; }
        }

        /// <summary>Tells whether the licence is limited in time (a trial or subscription licence).</summary>
        public bool IsLimited
        {
            get
            {
                return string.Compare(this.licenseType, "Trial", true, CultureInfo.InvariantCulture) == 0 ||
                    string.Compare(this.licenseType, "Subscription", true, CultureInfo.InvariantCulture) == 0;
            }
        }

        private readonly string id;
        private readonly string path;
        private readonly string userName;
        private readonly string userCompany;
        private readonly string userSerial;
        private readonly string licenseType;
        private readonly DateTime expirationDate;
    }
}
