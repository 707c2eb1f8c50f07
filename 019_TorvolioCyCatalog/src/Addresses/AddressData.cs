using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;

namespace Torvolio.CyCatalog.Addresses
{
    /// <summary>
    /// This container class is used in the address catalog to provide relevant detail informations about
    /// one certain address
    /// </summary>
    public class AddressData
    {
        //Company name
        private string strCompany = string.Empty;

        //First name of contact
        private string strFirstName = string.Empty;

        //Last name of contact
        private string strName = string.Empty;

        //Postal code
        private string strPostalCode = string.Empty;

        //City of address
        private string strTown = string.Empty;

        //Street and house number address
        private string strAddress = string.Empty;

        //Phone number
        private string strPhone = string.Empty;

        //Fax number
        private string strFax = string.Empty;

        //E-Mail address
        private string strEMail = string.Empty;

        //Working radii
        private List<string> workingRadius = new List<string>();

        //Logo image (representing the company)
        private System.Drawing.Image imgLogo;

        //Business segment information
        private BusinessSegmentInfo businessSegmentInfo = new BusinessSegmentInfo();

        //Url of the companies homepage
        private string strUrl = string.Empty;

        //Job title of address
        private string jobTitle = string.Empty;

        //Comment on the address
        private string comment = string.Empty;

        //Working status of the address
        private WorkingStatus workingStatus;

        #region properties

        /// <summary>
        /// Company name
        /// </summary>
        public string Company
        {
            get => strCompany;
            set => strCompany = value;
        }

        /// <summary>
        /// Name of contact
        /// </summary>
        public string Name
        {
            get => strName;
            set => strName = value;
        }

        /// <summary>
        /// First name of contact
        /// </summary>
        public string FirstName
        {
            get => strFirstName;
            set => strFirstName = value;
        }

        /// <summary>
        /// The working radius (represents the respective radius of the district managers (city area code))
        /// If this address is not a district manager this entry will not be filled.
        /// </summary>
        public List<string> WorkingRadius
        {
            get => workingRadius;
            set => workingRadius = value;
        }

        /// <summary>
        /// Postal code of the address
        /// </summary>
        public string PostalCode
        {
            get => strPostalCode;
            set => strPostalCode = value;
        }

        /// <summary>
        /// Town of address
        /// </summary>
        public string Town
        {
            get => strTown;
            set => strTown = value;
        }

        /// <summary>
        /// Street and number of address 
        /// </summary>
        public string Address
        {
            get => strAddress;
            set => strAddress = value;
        }

        /// <summary>
        /// Phone number of contact
        /// </summary>
        public string Phone
        {
            get => strPhone;
            set => strPhone = value;
        }

        /// <summary>
        /// (Optional) Fax number of contact
        /// </summary>
        public string Fax
        {
            get => strFax;
            set => strFax = value;
        }

        /// <summary>
        /// (Optional) E-Mail address of contact
        /// </summary>
        public string EMail
        {
            get => strEMail;
            set => strEMail = value;
        }

        /// <summary>
        /// (Optional) logo image of company
        /// </summary>
        public System.Drawing.Image Logo
        {
            get => imgLogo;
            set => imgLogo = value;
        }

        /// <summary>
        /// Information about the business segment(s) this address belongs to.
        /// </summary>
        public BusinessSegmentInfo BusinessesInfo
        {
            get => businessSegmentInfo;
            set => businessSegmentInfo = value;
        }

        /// <summary>
        /// (Optional) (The domain name of the companies root url (starts after the www.)
        /// </summary>
        public string Url
        {
            get => strUrl;
            set => strUrl = value;
        }

        /// <summary>
        /// (Optional) Custom comment
        /// </summary>
        public string Comment
        {
            get => comment;
            set => comment = value;
        }

        /// <summary>
        /// (Optional) Job title of the contact
        /// </summary>
        public string JobTitle
        {
            get => jobTitle;
            set => jobTitle = value;
        }

        /// <summary>
        /// Working status of this address (relocated, closed, etc.)
        /// </summary>
        public WorkingStatus WorkingStatus
        {
            get => workingStatus;
            set => workingStatus = value;
        }

        #endregion properties

        /// <summary>
        /// Two addresses are equal when their values match, except for the last name, which is not
        /// compared.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!(obj is AddressData))
                return false;

            AddressData p = (AddressData)obj;

            return strCompany == p.strCompany && strFirstName == p.strFirstName && strTown == p.strTown &&
            strAddress == p.strAddress && strPhone == p.strPhone && strFax == p.strFax && strEMail == p.strEMail &&
            RadiusEquals(workingRadius, p.workingRadius) && imgLogo == p.imgLogo && businessSegmentInfo.Equals(p.businessSegmentInfo) &&
            strUrl == p.strUrl && workingStatus == p.workingStatus && jobTitle == p.jobTitle && comment == p.comment;
        }

        public override int GetHashCode()
        {
            // The hash covers the same fields as Equals, so equal objects get equal hashes. Any
            // string field set to null throws here.
            return strCompany.GetHashCode() ^ strFirstName.GetHashCode() ^ strTown.GetHashCode() ^
            strAddress.GetHashCode() ^ strPhone.GetHashCode() ^ strFax.GetHashCode() ^ strEMail.GetHashCode() ^
            RadiusHash(workingRadius) ^ (imgLogo != null ? imgLogo.GetHashCode() : 0) ^ businessSegmentInfo.GetHashCode() ^ strUrl.GetHashCode() ^
            workingStatus.GetHashCode() ^ jobTitle.GetHashCode() ^ comment.GetHashCode();
        }

        private static bool RadiusEquals(List<string> a, List<string> b)
        {
            if (ReferenceEquals(a, b))
                return true;
            if (a == null || b == null)
                return false;
            return a.SequenceEqual(b);
        }

        private static int RadiusHash(List<string> list)
        {
            int hash = 0;
            foreach (string s in list)
                hash = unchecked(hash * 31 + (s != null ? s.GetHashCode() : 0));
            return hash;
        }

        /// <summary>
        /// Two nulls are equal, and null never equals an instance. The null checks use
        /// ReferenceEquals because == here would call this operator again.
        /// </summary>
        public static bool operator ==(AddressData left, AddressData right)
        {
            if (ReferenceEquals(left, right))
            {
                return true;
            }

            if (ReferenceEquals(left, null) || ReferenceEquals(right, null))
            {
                return false;
            }

            return left.Equals(right);
        }

        public static bool operator !=(AddressData left, AddressData right)
        {
            return !(left == right);
        }
    }
}
