using System;
using System.Collections.Specialized;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyCore;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.CaltaRa.Model
{
    /// <summary>
    /// Label options for a room: which values appear, held as flags, and an editable prefix per
    /// value, indexed by the flag's position in RoomLabelFlags. Class and data version 2 mark the
    /// format that includes both fields.
    /// </summary>
    [Serializable]
    [ClassVersion(2)]
    public class RoomLabelProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        #region Fields
        private RoomLabelFlags m_LabelFlags;
        private StringCollection m_LabelPrefixes;
        #endregion


        #region Lifecycle
        /// <summary>
        /// Initializes a new instance of the RoomLabelProperties class.
        /// </summary>
        public RoomLabelProperties()
            : base(typeof(BRoom), 0)
		{
            // The version must match the one GetObjectData writes, so that the serialization
            // constructor reads the label fields back.
            DataVersion = 2;

            m_LabelFlags = RoomLabelFlags.Name;
            m_LabelPrefixes = new StringCollection();
        }


        /// <summary>
        /// Initializes a new instance of the RoomLabelProperties class
        /// as copy of another object.
        /// </summary>
        /// <param name="source">The object to copy.</param>
        /// <exception cref="BaseArgumentNullException">Thrown if parameter 'source' is null.</exception>
        public RoomLabelProperties(RoomLabelProperties source)
            : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source", "Trying to initialize a " +
                    "'RoomLabelProperties' object using a null reference.");

            source.CopyValuesTo(this);
        }


		/// <summary>
		/// Serialization constructor.
		/// </summary>
		protected RoomLabelProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
		{
            // Data older than version 2 has no label fields, so it gets the defaults: only the
            // name shown and no prefixes.
            if (this.DataVersion >= 2)
            {
                m_LabelFlags = (RoomLabelFlags)info.GetValue("RoomLabelFlags", typeof(RoomLabelFlags));
                m_LabelPrefixes = (StringCollection)info.GetValue("LabelPrefixes", typeof(StringCollection));
            }
            else
            {
                m_LabelFlags = RoomLabelFlags.Name;
                m_LabelPrefixes = new StringCollection();
            }
		}
        #endregion


        #region FlagsEnums
        /// <summary>
        /// Each flag's position in the Enum.GetValues order is also its prefix index and its list
        /// row. Inserting a member in the middle shifts every stored prefix and persisted
        /// LabelPrefix option after it.
        /// </summary>
        [FlagsAttribute]
        public enum RoomLabelFlags
        {
            /// <summary>
            /// Flags are single bits, so any combination is valid. Adding one means adding its
            /// resource string "strRoomLabel" + member name.
            /// </summary>
            Name                  = 0x0001, // Strings will be retrieved from resource
            Apartment             = 0x0002, // Strings will be retrieved from resource
            FloorArea             = 0x0004, // Strings will be retrieved from resource
            FloorOutline          = 0x0008, // Strings will be retrieved from resource
            ContourVolume         = 0x0010, // Strings will be retrieved from resource
            Din277AreaUsage       = 0x0020, // Strings will be retrieved from resource
            Din277NetAreaLower    = 0x0040, // Strings will be retrieved from resource
            Din277NetAreaUpper    = 0x0080, // Strings will be retrieved from resource
            Din277NetAreaSum      = 0x0100, // Strings will be retrieved from resource
            Din277NetVolume       = 0x0200, // Strings will be retrieved from resource
            WoFlVAreaType         = 0x0400, // Strings will be retrieved from resource
            WoFlVArea             = 0x0800, // Strings will be retrieved from resource
            Notice                = 0x1000, // Strings will be retrieved from resource
            // named by the ACP loader
            FreeText              = 0x2000,
            Division              = 0x4000,
            Number                = 0x8000,
            Area                  = 0x10000,
            FinishedFloor         = 0x20000,
            Diameter              = 0x40000,
            FinishedCeiling       = 0x80000,
            Volume                = 0x100000,
        }
        #endregion


        #region ICyDialogPageProvider implementation
        /// <summary>
		/// <see cref="AddDialogPages"/>.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
				return false;

            // The page is created pre-initialized, so its controls are built only when the dialog
            // shows it.
            RoomLabelPropertiesPage roomLabelPage = new RoomLabelPropertiesPage(true);
            roomLabelPage.ListImage = ResourceHelper.LoadBitmap("imgRoomLabel32");
            roomLabelPage.TreeImage = ResourceHelper.LoadBitmap("imgRoomLabel16");
            roomLabelPage.SetDataReference(this);

            // With no parent node, the page goes at the top level of the container.
            if(args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(roomLabelPage);
            else
                args.PageContainer.PageNodes.Add(roomLabelPage);

			return true;
		}
        #endregion


        #region ICyDialogDefaultsProvider implementation
        /// <summary>
        /// <see cref="ReadDefaults"/>.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
                return false;

            // The stored option value is cast straight to the flags, so it must hold a
            // RoomLabelFlags.
            CyConfigOption option = category.Options["RoomLabels"];
            if (option != null && option.Value != null)
                m_LabelFlags = (RoomLabelFlags)option.Value;
            else
                m_LabelFlags = RoomLabelFlags.Name;

            // One prefix per enum member is always rebuilt, using options LabelPrefix0.. and
            // filling missing ones with empty strings. Indexes therefore line up with the flag
            // positions.
            this.m_LabelPrefixes.Clear();
            Array roomLabelFlagValues = Enum.GetValues(typeof(RoomLabelFlags));
            for (int i = 0; i < roomLabelFlagValues.Length; i++)
            {
                option = category.Options["LabelPrefix" + i];
                if (option != null && option.Value != null)
                    this.m_LabelPrefixes.Add((option.Value as string));
                else
                    this.m_LabelPrefixes.Add(string.Empty);
            }

            return true;
        }


        /// <summary>
        /// <see cref="WriteDefaults"/>.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
                return false;

            // The true argument creates the option if absent, so the first save writes every
            // value.
            CyConfigOption option = category.Options["RoomLabels", true];
            if (option != null)
                option.Value = m_LabelFlags;

            // Only as many LabelPrefix options are written as prefixes exist; higher stored
            // indexes keep their old values.
            for (int i = 0; i < m_LabelPrefixes.Count; i++)
            {
                option = category.Options["LabelPrefix" + i, true];
                if (option != null)
                    option.Value = m_LabelPrefixes[i];
            }

            // The return value reflects whether the configuration persisted, not just whether the
            // values were assigned.
            return category.Configuration.PersistChanges();
        }
        #endregion


        #region Miscellaneous
        /// <summary>
        /// Copies the values of this object to another RoomLabelProperties object.
        /// </summary>
        /// <param name="destination">The object that receives the values.</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // Check destination reference
            if(destination == null)
                throw new BaseArgumentNullException("destination");

            // Reject copy-to-self operations
            if(destination == this)
                return;

            // Check destination type
            RoomLabelProperties destinationRoomLabelProperties = destination as RoomLabelProperties;
            if (destinationRoomLabelProperties == null)
                throw new BaseArgumentException("Parameter 'destination' is not " +
                    "of type 'RoomLabelProperties'.");

            // Copy values from this instance to destination
            SetDestinationValues(destinationRoomLabelProperties);
        }


		/// <summary>
		/// Returns a deep copy of this object.
		/// </summary>
		/// <returns>A deep copy of this instance.</returns>
		public override object Clone()
		{
			return new RoomLabelProperties(this);
		}


        /// <summary>
        /// Serializes the properties into an object.
        /// </summary>
        /// <param name="info">Serialization info object.</param>
        /// <param name="context">Streaming context object.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The current version is stamped before the base writes it, so saved data always
            // carries the label fields.
            base.DataVersion = 2;
            base.GetObjectData(info, context);

            info.AddValue("RoomLabelFlags", m_LabelFlags);
            info.AddValue("LabelPrefixes", m_LabelPrefixes);
        }
        #endregion


        #region Properties
        public RoomLabelFlags RoomLabels
        {
            get { return m_LabelFlags; }
            set { m_LabelFlags = value; }
        }


        /// <summary>
        /// Returns the live collection, so callers' changes alter this object directly.
        /// </summary>
        public StringCollection LabelPrefixes
        {
            get
            {
                return m_LabelPrefixes;
            }
        }
        #endregion


        #region Helper
        /// <summary>
        /// An out-of-range index, including a negative one, gives an empty prefix instead of
        /// throwing.
        /// </summary>
        public string GetLabelPrefix(int index)
        {
            if ((index < 0) || (index >= m_LabelPrefixes.Count))
                return string.Empty;

            return m_LabelPrefixes[index];
        }


        /// <summary>
        /// The collection is padded with empty strings up to the index, so any non-negative index
        /// can be set. A negative index changes nothing.
        /// </summary>
        public void SetLabelPrefix(int index, string prefix)
        {
            if (m_LabelPrefixes == null)
                m_LabelPrefixes = new StringCollection();

            while (index >= m_LabelPrefixes.Count)
                m_LabelPrefixes.Add(string.Empty);

            if(index >= 0)
                m_LabelPrefixes[index] = prefix;
        }


        /// <summary>
        /// Prefixes are copied into the destination's own collection, so the two objects do not
        /// share one list.
        /// </summary>
        private void SetDestinationValues(RoomLabelProperties destination)
        {
            destination.m_LabelFlags = m_LabelFlags;
            if (destination.m_LabelPrefixes == null)
                destination.m_LabelPrefixes = new StringCollection();
            else
                destination.m_LabelPrefixes.Clear();
            foreach (string str in this.m_LabelPrefixes)
                destination.m_LabelPrefixes.Add(str);
        }
        #endregion
    }
}
