namespace Torvolio.CyVisu.Files
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Runtime.Serialization;


    /// <summary>
    /// Contains some general information about a CygFile
    /// </summary>
    [Serializable]
    public class CygFileInfo : ISerializable, IDisposable
    {
        private CygObjectType objectType;

        // product info
        private readonly Dictionary<int, string> product = new Dictionary<int, string>();
        private readonly Dictionary<int, string> productLink = new Dictionary<int, string>();
        private readonly Dictionary<int, string> productLinkText = new Dictionary<int, string>();
        // company info
        private readonly Dictionary<int, string> company = new Dictionary<int, string>();
        private readonly Dictionary<int, string> companyLink = new Dictionary<int, string>();
        private readonly Dictionary<int, string> companyLinkText = new Dictionary<int, string>();
        private readonly Dictionary<int, string> additionalInfo = new Dictionary<int, string>();
        private readonly Dictionary<int, string> comment = new Dictionary<int, string>();
        private int cultureLCID;
        private readonly Dictionary<int, string> toolTipTitle = new Dictionary<int, string>();
        private readonly Dictionary<int, string> toolTipText = new Dictionary<int, string>();
        private int infoVersion;
        private const int currentInfoVersion = 3;
        private Image toolTipImage;
        /// <summary>
        /// Creates a new default CygFileInfo object.
        /// </summary>
        public CygFileInfo() : this(CygObjectType.NotSpecified)
        {
            this.cultureLCID = System.Threading.Thread.CurrentThread.CurrentCulture.LCID;
        }
        /// <summary>
        /// Creates a new CygFileInfo object
        /// </summary>
        /// <param name="objectType">Specifies the type of CygFile</param>
        public CygFileInfo(CygObjectType objectType)
        {
            this.objectType = objectType;
            this.infoVersion = currentInfoVersion;
            this.toolTipImage = null;
        }
        /// <summary>
        /// Containes the serialized object data to deserialize the object
        /// </summary>
        /// <remarks>This Contructor does nothing at all to the calling object, it exsists merely
        /// to deserialize an object from a serialized state</remarks>
        /// <param name="info"></param>
        /// <param name="context"></param>
        /// <exception cref="SerializationException">Is thrown if there was an error deserializing an object</exception>
        protected CygFileInfo(SerializationInfo info, StreamingContext context)
        {
            objectType = (CygObjectType)(info.GetValue("objectType", typeof(CygObjectType)));

            this.infoVersion = 0;
            // Only the newer layouts carry more than nine members; older streams have no
            // "infoVersion" entry, so reading it would throw.
            bool infoVersionValid = (info.MemberCount > 9);
            if(infoVersionValid)
            {
                try
                {
                    this.infoVersion = info.GetInt32("infoVersion");
                }
                catch(Exception)
                {
                    // A stream whose member count suggests a version but has no readable
                    // "infoVersion" is treated like the oldest layout, with infoVersion left at 0.
                    infoVersionValid = false;
                }
            }
            // Only version 2 stores "CultureLCID". Every other version, including 3, falls back to
            // the fixed default below, so the culture a version-3 object was saved with is not
            // restored by this constructor.
            if(infoVersionValid && this.infoVersion == 2)
            {
                this.cultureLCID = info.GetInt32("CultureLCID");
            }
            else
            {
                // Fixed fallback LCID for layouts without a stored culture. The legacy tooltip
                // strings below are keyed under this value.
                this.cultureLCID = 1031;
            }
            if(infoVersionValid && this.infoVersion >= 1)
            {
                this.toolTipImage = (Image)(info.GetValue("toolTipImage", typeof(Image)));
                // Before version 3, tooltip title and text were single strings. They are wrapped
                // into the per-culture dictionaries under cultureLCID, so the getters find them
                // only when the current culture matches it.
                if(this.infoVersion < 3)
                {
                    this.toolTipTitle.Add(this.cultureLCID, info.GetString("toolTipTitle"));
                    this.toolTipText.Add(this.cultureLCID, info.GetString("toolTipText"));
                }
            }
            else
            {
                this.toolTipImage = null;
            }
            // Layouts before version 3 stored plain strings. Empty strings are skipped so the
            // getters still return String.Empty without a stored entry. All of these fields are
            // keyed by the current culture at load time.
            if(this.infoVersion < 3)
            {
                string keyContent = info.GetString("product");
                if(!String.IsNullOrEmpty(keyContent))
                {
                    this.product.Add(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID, keyContent);
                }
                keyContent = info.GetString("productLink");
                if(!String.IsNullOrEmpty(keyContent))
                {
                    this.productLink.Add(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID, keyContent);
                }
                keyContent = info.GetString("productLinkText");
                if(!String.IsNullOrEmpty(keyContent))
                {
                    this.productLinkText.Add(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID, keyContent);
                }
                keyContent = info.GetString("company");
                if(!String.IsNullOrEmpty(keyContent))
                {
                    this.company.Add(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID, keyContent);
                }
                keyContent = info.GetString("companyLink");
                if(!String.IsNullOrEmpty(keyContent))
                {
                    this.companyLink.Add(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID, keyContent);
                }
                keyContent = info.GetString("companyLinkText");
                if(!String.IsNullOrEmpty(keyContent))
                {
                    this.companyLinkText.Add(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID, keyContent);
                }
                keyContent = info.GetString("additionalInfo");
                if(!String.IsNullOrEmpty(keyContent))
                {
                    this.additionalInfo.Add(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID, keyContent);
                }
                keyContent = info.GetString("comment");
                if(!String.IsNullOrEmpty(keyContent))
                {
                    this.comment.Add(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID, keyContent);
                }
            }
            else
            {
                // From version 3 on, whole per-culture dictionaries are serialized. They replace
                // the empty instances created by the field initializers.
                this.product = (Dictionary<int, string>)(info.GetValue("productDict", typeof(Dictionary<int, string>)));
                this.productLink = (Dictionary<int, string>)(info.GetValue("productLinkDict", typeof(Dictionary<int, string>)));
                this.productLinkText = (Dictionary<int, string>)(info.GetValue("productLinkTextDict", typeof(Dictionary<int, string>)));
                this.company = (Dictionary<int, string>)(info.GetValue("companyDict", typeof(Dictionary<int, string>)));
                this.companyLink = (Dictionary<int, string>)(info.GetValue("companyLinkDict", typeof(Dictionary<int, string>)));
                this.companyLinkText = (Dictionary<int, string>)(info.GetValue("companyLinkTextDict", typeof(Dictionary<int, string>)));
                this.additionalInfo = (Dictionary<int, string>)(info.GetValue("additionalInfoDict", typeof(Dictionary<int, string>)));
                this.comment = (Dictionary<int, string>)(info.GetValue("commentDict", typeof(Dictionary<int, string>)));
                this.toolTipTitle = (Dictionary<int, string>)(info.GetValue("toolTipTitleDict", typeof(Dictionary<int, string>)));
                this.toolTipText = (Dictionary<int, string>)(info.GetValue("toolTipTextDict", typeof(Dictionary<int, string>)));
            }
        }

        /// <summary>
        /// Returns the entry for the current culture only, with no fallback to another culture. A
        /// missing entry gives String.Empty, never null.
        /// </summary>
        private static string getString(Dictionary<int, string> dict)
        {
            string result;
            dict.TryGetValue(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID, out result);
            return result ?? String.Empty;
        }

        /// <summary>
        /// Remove then Add replaces any existing value for the current culture, where Add alone
        /// would throw on a duplicate key. Entries for other cultures are left untouched. A null
        /// value is stored as is and reads back as String.Empty.
        /// </summary>
        private static void setString(Dictionary<int, string> dict, string val)
        {
            dict.Remove(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID);
            dict.Add(Torvolio.PrilaZo.Globalization.Dictionary.CurrentCultureLCID, val);
        }

        /// <summary>
        /// Gets/Sets the CygObjectType of this CygFile
        /// </summary>
        /// <see cref="CygObjectType"/>
        public CygObjectType ObjectType
        {
            get
            {
                return objectType;
            }
            set
            {
                objectType = value;
            }
        }
        /// <summary>
        /// Gets/Sets the product name
        /// </summary>
        /// <seealso cref="ProductLink"/><seealso cref="ProductLinkText"/><seealso cref="Company"/>
        /// <seealso cref="CompanyLink"/><seealso cref="CompanyLinkText"/><seealso cref="AdditionalInfo"/>
        public string Product
        {
            get
            {
                return getString(product);
            }
            set
            {
                setString(product, value);
            }
        }
        /// <summary>
        /// Gets/Sets the product link
        /// </summary>
        /// <seealso cref="Product"/><seealso cref="ProductLinkText"/><seealso cref="Company"/>
        /// <seealso cref="CompanyLink"/><seealso cref="CompanyLinkText"/><seealso cref="AdditionalInfo"/>
        public string ProductLink
        {
            get
            {
                return getString(productLink);
            }
            set
            {
                setString(productLink, value);
            }
        }
        /// <summary>
        /// Gets/Sets the display text of the product link
        /// </summary>
        /// <seealso cref="Product"/><seealso cref="ProductLink"/><seealso cref="Company"/>
        /// <seealso cref="CompanyLink"/><seealso cref="CompanyLinkText"/><seealso cref="AdditionalInfo"/>
        public string ProductLinkText
        {
            get
            {
                return getString(productLinkText);
            }
            set
            {
                setString(productLinkText, value);
            }
        }
        /// <summary>
        /// Gets/Sets the company name
        /// </summary>
        /// <seealso cref="Product"/><seealso cref="ProductLink"/><seealso cref="ProductLinkText"/>
        /// <seealso cref="CompanyLink"/><seealso cref="CompanyLinkText"/><seealso cref="AdditionalInfo"/>
        public string Company
        {
            get
            {
                return getString(company);
            }
            set
            {
                setString(company, value);
            }
        }
        /// <summary>
        /// Gets/Sets the company link
        /// </summary>
        /// <seealso cref="Product"/><seealso cref="ProductLink"/><seealso cref="ProductLinkText"/>
        /// <seealso cref="Company"/><seealso cref="CompanyLinkText"/><seealso cref="AdditionalInfo"/>
        public string CompanyLink
        {
            get
            {
                return getString(companyLink);
            }
            set
            {
                setString(companyLink, value);
            }
        }
        /// <summary>
        /// Gets/Sets the display text of the company link
        /// </summary>
        /// <seealso cref="Product"/><seealso cref="ProductLink"/><seealso cref="ProductLinkText"/>
        /// <seealso cref="Company"/><seealso cref="CompanyLink"/><seealso cref="AdditionalInfo"/>
        public string CompanyLinkText
        {
            get
            {
                return getString(companyLinkText);
            }
            set
            {
                setString(companyLinkText, value);
            }
        }
        /// <summary>
        /// Gets/Sets some additional information
        /// </summary>
        /// <seealso cref="Product"/><seealso cref="ProductLink"/><seealso cref="ProductLinkText"/>
        /// <seealso cref="Company"/><seealso cref="CompanyLink"/><seealso cref="CompanyLinkText"/>
        public string AdditionalInfo
        {
            get
            {
                return getString(additionalInfo);
            }
            set
            {
                setString(additionalInfo, value);
            }
        }
        /// <summary>
        /// Gets/Sets the user comment for this file
        /// </summary>
        public string Comment
        {
            get
            {
                return getString(comment);
            }
            set
            {
                setString(comment, value);
            }
        }
        /// <summary>
        /// Gets/Set the tooltip title
        /// </summary>
        public string ToolTipTitle
        {
            get
            {
                return getString(toolTipTitle);
            }
            set
            {
                setString(toolTipTitle, value);
            }
        }
        /// <summary>
        /// Gets/Sets the tooltip text
        /// </summary>
        public string ToolTipText
        {
            get
            {
                return getString(toolTipText);
            }
            set
            {
                setString(this.toolTipText, value);
            }
        }
        /// <summary>
        /// Gets/Sets the tooltip image
        /// </summary>
        public Image ToolTipImage
        {
            // The returned image is still owned by this object and is disposed when it is replaced
            // or when this object is disposed.
            get
            {
                return this.toolTipImage;
            }
            // The previous image is disposed before the new one is stored, so a caller must not
            // keep using an image it handed in earlier. Assigning the same instance again leaves
            // the stored image undisposed.
            set
            {
                if(this.toolTipImage != null && !object.ReferenceEquals(this.toolTipImage, value))
                {
                    this.toolTipImage.Dispose();
                }
                this.toolTipImage = value;
            }
        }
        /// <summary>
        /// Gets/Sets the CultureLCID with which the strings where loaded
        /// </summary>
        public int CultureLCID
        {
            get
            {
                return cultureLCID;
            }
            set
            {
                this.cultureLCID = value; //use no validity check for now since we just want to store this
            }
        }
        /// <summary>
        /// Guards Dispose(bool) so the tooltip image is released at most once.
        /// </summary>
        private bool disposed = false;
        /// <summary>
        /// Releases the resources held by the object
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if(!this.disposed)
            {
                if(disposing)
                {

                    if(this.toolTipImage != null)
                    {
                        this.toolTipImage.Dispose();
                        this.toolTipImage = null;
                    }
                }
            }
            disposed = true;
        }
        /// <summary>
        /// Release the object
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// Serializes a Object
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Writing always stamps the current version, so the reading constructor takes the
            // dictionary branch for this data.
            this.infoVersion = currentInfoVersion;
            info.AddValue("objectType", this.objectType);

            info.AddValue("productDict", this.product);
            info.AddValue("productLinkDict", this.productLink);
            info.AddValue("productLinkTextDict", this.productLinkText);

            info.AddValue("companyDict", this.company);
            info.AddValue("companyLinkDict", this.companyLink);
            info.AddValue("companyLinkTextDict", this.companyLinkText);

            info.AddValue("additionalInfoDict", this.additionalInfo);
            info.AddValue("commentDict", this.comment);
            // "infoVersion" makes the member count exceed nine, which the reading constructor
            // checks before it tries to read the version.
            info.AddValue("infoVersion", this.infoVersion);
            info.AddValue("toolTipTitleDict", this.toolTipTitle);
            info.AddValue("toolTipTextDict", this.toolTipText);
            // The image goes in as a serialized object. A null image is written as null and is
            // read back as null.
            info.AddValue("toolTipImage", this.toolTipImage);
        }
    }
}
