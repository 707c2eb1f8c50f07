/*
 * Describes one mounting-system part keyed by a string identifier, which also serves as the
 * article number used to find its entry in PartsListHandler.AssemblySystemArticles. It holds name,
 * item type, load, item file, offset, support height, and sets of roof cladding types and roof
 * types. The item can be serialized, cloned and copied, and all copying runs through CopyFieldsTo.
 * Equality and hashing combine the identifier with the name compared case-insensitively.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
    [ClassVersionAttribute(2)]
    [Serializable()]
    public class MountingSystemItem : UniqueObject<string>, ICopyable<MountingSystemItem>
    {
        #region Constants

        private const Int32 CLASS_VERSION = 2;
        #endregion

        #region Members

        private string name;
        private AssemblySystemItemType itemType;
        private double load;
        private string itemFile;
        private Vector3 offset;
        private Double supportHeight;
        private RoofCladdingType roofCladdingTypes;
        private RoofType roofTypes;
        private MountingArticle assemblySystemArticle;
        #endregion

        #region Constructor

        public MountingSystemItem(string identifier)
        : base(identifier)
        {
            offset = new Vector3();
            // Adds up every enum value so a new item covers all roof cladding types. With members
            // 1, 2 and 4 the sum is 7, the same as OR-ing them; this holds only while each member
            // is a distinct bit.
            foreach (RoofCladdingType roofCladdingType in Enum.GetValues(typeof(RoofCladdingType)))
                this.roofCladdingTypes = (RoofCladdingType)((int)this.roofCladdingTypes + (int)roofCladdingType);

            // Same summing for roof types, starting from the zero default.
            foreach (RoofType roofType in Enum.GetValues(typeof(RoofType)))
                this.roofTypes = (RoofType)((int)this.roofTypes + (int)roofType);

            this.assemblySystemArticle = PartsListHandler.AssemblySystemArticles.Find(article=>article.ArticleNumber == identifier);
        }

        public MountingSystemItem(MountingSystemItem source)
        : base(source)
        {
            // Must exist before CopyFieldsTo runs, because it writes into destination.Offset
            // instead of replacing it.
            offset = new Vector3();
            source.CopyFieldsTo(this);
        }

        protected MountingSystemItem(SerializationInfo info, StreamingContext context)
        : base(info, context)
        {
            // When a field is missing or unreadable, the exception is logged and the remaining
            // fields keep their defaults (offset stays a zero vector). The article is still looked up
            // afterwards.
            this.offset = new Vector3();
            try
            {
                this.name = info.GetString("name");
                // Enums are stored as integers and cast back, so renumbering enum members changes
                // what stored data means.
                this.itemType = (AssemblySystemItemType)info.GetInt32("itemType");
                this.load = info.GetDouble("load");
                this.itemFile = info.GetString("itemFile");
                this.offset = (Vector3)info.GetValue("offset", typeof(Vector3));
                this.supportHeight = info.GetDouble("supportHeight");
                this.roofCladdingTypes = (RoofCladdingType)info.GetInt32("roofCladdingTypes");
                this.roofTypes = (RoofType)info.GetInt32("roofTypes");
            }
            catch (Exception exception)
            {
                Logging.Log(this, exception);
            }

            this.assemblySystemArticle = PartsListHandler.AssemblySystemArticles.Find(item=>item.ArticleNumber == this.Identifier);
        }

        #endregion

        #region Properties

        public Vector3 Offset
        {
            get => offset;
            set => offset = value; 
        }

        public string Name
        {
            get => name;
            set => name = value;
        }

        public AssemblySystemItemType ItemType
        {
            get => itemType;
            set => itemType = value;
        }

        public double SupportHeight
        {
            get => supportHeight;
            set => supportHeight = value;
        }

        public RoofCladdingType RoofCladdingTypes
        {
            get => roofCladdingTypes;
            set => roofCladdingTypes = value;
        }

        public RoofType RoofTypes
        {
            get => roofTypes;
            set => roofTypes = value;
        }

        public string ItemFile
        {
            get => itemFile;
            set => itemFile = value;
        }

        /// <summary>
        /// Always false for this class.
        /// </summary>
        internal bool IsArchive
        {
            get => false;
        }
        #endregion

        #region Events

        #endregion

        #region Methods

        /// <summary>
        /// Builds a new item through the copy constructor. The offset gets its own vector, while
        /// the article reference is shared.
        /// </summary>
        public override object Clone()
        {
            return new MountingSystemItem(this);
        }

        /// <summary>
        /// Keys must match those read by the serialization constructor; renaming one makes reading
        /// fail from that key on.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("name", this.name);
            info.AddValue("itemType", (int)this.itemType);
            info.AddValue("load", this.load);
            info.AddValue("itemFile", this.itemFile);
            info.AddValue("offset", this.offset);
            info.AddValue("supportHeight", this.supportHeight);
            info.AddValue("roofCladdingTypes", (int)this.roofCladdingTypes);
            info.AddValue("roofTypes", this.roofTypes);
        }

        /// <summary>
        /// Throws for null. Returns without change when destination is this item or has another
        /// identifier, so copying item "A" into item "B" does nothing.
        /// </summary>
        public virtual void CopyValuesTo(MountingSystemItem destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if ((destination == this) || !destination.Identifier.Equals(this.Identifier))
                return;

            this.CopyFieldsTo(destination);
        }

        public virtual void CopyValuesFrom(MountingSystemItem source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            if (source == this)
                return;

            // Delegates to source.CopyValuesTo(this), so the same identifier rule applies.
            source.CopyValuesTo(this);
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// In the end, destination.offset holds a copy of this instance's offset values, so later
        /// changes to one offset do not show up in the other.
        /// </summary>
        private void CopyFieldsTo(MountingSystemItem destination)
        {
            // Unlike the public copy methods, a null destination is ignored without an exception.
            if (destination == null)
                return;

            destination.name = name;
            destination.itemType = this.itemType;
            destination.load = this.load;
            destination.itemFile = this.itemFile;
            // Writes into the destination's existing vector, which must not be null; both
            // constructors create one for this.
            this.offset.CopyValuesTo(destination.Offset);
            destination.supportHeight = this.supportHeight;
            destination.roofCladdingTypes = this.roofCladdingTypes;
            destination.roofTypes = this.roofTypes;
            destination.supportHeight = this.supportHeight;
            // The article object is shared between both items, not duplicated.
            destination.assemblySystemArticle = this.assemblySystemArticle;
        }
        #endregion

        #region Overrides

        public override string ToString()
        {
            // Yields an empty string when name is null.
            return $"{name}";
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;

            MountingSystemItem item = obj as MountingSystemItem;
            // Identifiers compare exactly, while names ignore case under the current culture.
            // "Rail" and "RAIL" match; the same name under another identifier does not.
            return (item != null && Identifier == item.Identifier
                && String.Compare(this.name, item.name, StringComparison.CurrentCultureIgnoreCase) == 0);
        }

        public override int GetHashCode()
        {
            // Uses the same case-insensitive comparer as Equals, so equal items hash alike; a null
            // name contributes 0.
            return Identifier.GetHashCode() ^ (this.name != null ? StringComparer.CurrentCultureIgnoreCase.GetHashCode(this.name) : 0);
        }
        #endregion

        #region Helper

        #endregion
    }
}
