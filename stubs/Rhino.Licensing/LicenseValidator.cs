// Stand-in for Rhino.Licensing.LicenseValidator: validates a licence file, an XML document
// <license id=".." expiration=".." type=".."> signed with an enveloped XML signature, against
// an RSA public key given as <RSAKeyValue> XML.
using System;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;
using System.Xml;

namespace Rhino.Licensing
{
    public class LicenseValidator : IDisposable
    {
        public LicenseValidator(string publicKey, string licensePath)
        {
            this.publicKey = publicKey;
            this.licensePath = licensePath;
        }

        /// <summary>Throws unless the file holds a licence signed for the public key that has not expired.</summary>
        public void AssertValidLicense()
        {
            if (!File.Exists(this.licensePath))
            {
                throw new LicenseNotFoundException("The licence file was not found: " + this.licensePath);
            }

            XmlDocument document = new XmlDocument();
            document.PreserveWhitespace = true;
            document.Load(this.licensePath);

            XmlNodeList signatures = document.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl);
            if (signatures.Count != 1)
            {
                throw new LicenseNotFoundException("The licence file is not signed.");
            }

            using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider())
            {
                rsa.FromXmlString(this.publicKey);
                SignedXml signedXml = new SignedXml(document);
                signedXml.LoadXml((XmlElement)signatures[0]);
                if (!signedXml.CheckSignature(rsa))
                {
                    throw new LicenseNotFoundException("The signature of the licence file is not valid.");
                }
            }

            if (this.checkFuture)
            {
                string expiration = document.DocumentElement.GetAttribute("expiration");
                if (!string.IsNullOrEmpty(expiration) &&
                    DateTime.Parse(expiration, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind) < DateTime.Now)
                {
                    throw new LicenseExpiredException("The licence expired on " + expiration + ".");
                }
            }
        }

        /// <summary>Stops later calls of <see cref="AssertValidLicense"/> from checking the expiration.</summary>
        public void DisableFutureChecks()
        {
            this.checkFuture = false;
        }

        public void Dispose()
        {
        }

        private readonly string publicKey;
        private readonly string licensePath;
        private bool checkFuture = true;
    }
}
