namespace Torvolio.CaltaRa.Elements.Openings
{
    using System;

    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Attributes;
    using Torvolio.PrilaZo.Configuration;
    using Torvolio.CyGUI.Base;
    
    using Torvolio.CyMath;

    /// <summary>
    /// Provides parameters for representing windows with one faced casements in plan.
    /// </summary>
    [Serializable]
    [ClassVersion(13)]
    public class WindowRepresentationProperties : OpeningRepresentationProperties, ICyDialogPageProvider
    {
        /// <summary>
        /// Represents the type for the representation of a window in plan.
        /// </summary>
        public enum WindowRepresentationType { None = 0, SingleLine = 1, DoubleLine = 2, DoubleLineWithJambs = 3 };

        /// <summary>
        /// Plan display defaults; ReadDefaults can replace them from the configuration, and copying
        /// or deserializing always replaces them.
        /// </summary>
        private WindowRepresentationType defaultRepType = WindowRepresentationType.DoubleLineWithJambs;
        private double lineDist = 0.08;
        private double jambWidth = 0.12;
        private bool useRabbetDepth = true;

        /// <summary>
        /// Initializes a new instance of the WindowRepresentationProperties class.
        /// </summary>
        /// <param name="baseObjectType">The type of the base object.</param>
        public WindowRepresentationProperties(Type baseObjectType, int subType)
            : base (baseObjectType, subType) 
		{
            // New instances show the sill text and its dimension; files older than data version 10
            // get the same values on load.
            this.ShowSillText          = true;
            this.ShowSillTextDimension = true;
		}

        /// <summary>
        /// Initializes a new instance of the WindowRepresentationProperties class.
        /// </summary>
        /// <param name="source">The source information to be copied from.</param>
        public WindowRepresentationProperties(WindowRepresentationProperties source)
            : base(source)
        {
            // base(source) has already run by this point, so a null source can fail inside the
            // base constructor before this check is reached.
            if (source == null) throw new BaseArgumentNullException("source");
            // Only this class's four fields are copied here; the base constructor copies the
            // inherited values.
            source.CopyWindowPropertiesValuesTo(this);
        }

        /// <summary>
        /// Initializes a new instance of the WindowRepresentationProperties class with serialized data.
        /// </summary>
        /// <param name="info">The serializationInfo from which to retrieve the data.</param>
        /// <param name="context">The source and destination of a given serialized stream.</param>
        protected WindowRepresentationProperties(
            System.Runtime.Serialization.SerializationInfo info,
            System.Runtime.Serialization.StreamingContext  context)
            : base(info, context)
        {
            this.defaultRepType = (WindowRepresentationType)info.GetValue("defaultRepresentationType", typeof(WindowRepresentationType));
            this.lineDist       = (double)info.GetValue("lineDistance", typeof(double));
            this.jambWidth      = (double)info.GetValue("jambWidth", typeof(double));
            // Stays false when the entry is missing or unreadable, so older files load without
            // rabbet depth even though new instances default to true.
            this.useRabbetDepth = false;
           
            // Only data version 10 and later writes useRabbetDepth, so the key is looked up only
            // in those streams.
            if (DataVersion >= 10)
            {
                try
                {
                    this.useRabbetDepth = info.GetBoolean("useRabbetDepth");
                }
                catch (System.Runtime.Serialization.SerializationException e)
                {
                    // A missing key is logged as a warning and not rethrown, so the object still
                    // loads with useRabbetDepth false.
                    Logging.Log(this, "Deserialization constructor", e.Message, LoggingType.Warning);
                }
            }
            else
            {
                // Streams older than version 10 get the sill text flags forced on, the same values
                // the normal constructor sets.
                this.ShowSillText          = true;
                this.ShowSillTextDimension = true;
            }
        }

        /// <summary>Copies the values from this instance to another.</summary>
        /// <param name="destination">The object the values shall be copied to.</param>
        /// <exception cref="BaseArgumentException">
        /// The 'destination' parameter does not have the type 'WindowRepresentationProperties'.
        /// </exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null) throw new BaseArgumentNullException("destination");
            // Copying onto itself is a no-op, which also skips the base copy.
            if (destination == this) return;

            WindowRepresentationProperties dest = destination as WindowRepresentationProperties;
            // The type check runs before base.CopyValuesTo, so a wrong destination type leaves the
            // destination untouched.
            if (dest == null) throw new BaseArgumentException("Parameter has not type 'WindowRepresentationProperties'.", "destination");

            base.CopyValuesTo(destination);
            this.CopyWindowPropertiesValuesTo(dest);
        }

        /// <summary>Gets global parameters, that are present for all openings.</summary>
        /// <returns>'True' all dialog pages have been added successfully; otherwise 'False'.</returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
            // Adding and added are both raised with the same args object, so handlers of the
            // second event see what the first added.
            this.FireAddingDialogPages(eventArgs);
            this.FireAddedDialogPages(eventArgs);
            return true;
        }

        /// <summary>Reads default values from the configuration.</summary>
        /// <param name="eventArgs">Information about the originating dialog.</param>
        /// <returns>'True' if the values could be loaded successfully; otherwise 'False'.</returns>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // The base result is ignored; the return value reflects only whether this level found
            // a category.
            base.ReadDefaults(eventArgs);

            CyConfigCategory cat = eventArgs.ConfigCategory;
            if (cat == null) return false;

            CyConfigOption opt = cat.Options["DefaultRepresentationType"];
            // Options that are missing or null keep the current value; a stored value of another
            // type throws on the cast.
            if (opt != null && opt.Value != null) this.defaultRepType = (WindowRepresentationType)opt.Value;

            opt = cat.Options["LineDistance"];
            if (opt != null && opt.Value != null) this.lineDist = (double)opt.Value;

            opt = cat.Options["JambWidth"];
            if (opt != null && opt.Value != null) this.jambWidth = (double)opt.Value;

            opt = cat.Options["UseRabbetDepth"];
            if (opt != null && opt.Value != null) this.useRabbetDepth = (bool)opt.Value;

            return true;
        }

        /// <summary>Writes default values into the configuration.</summary>
        /// <param name="eventArgs">Information about the originating dialog.</param>
        /// <returns>'True' if the values were saved successfully; otherwise 'False'.</returns>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.WriteDefaults(eventArgs);

            CyConfigCategory cat = eventArgs.ConfigCategory;
            if (cat == null) return false;

            // The true argument asks the option collection for the entry by this name; a null
            // result skips that value without failing.
            CyConfigOption opt = cat.Options["DefaultRepresentationType", true];
            if (opt != null) opt.Value = this.defaultRepType;

            opt = cat.Options["LineDistance", true];
            if (opt != null) opt.Value = this.lineDist;

            opt = cat.Options["JambWidth", true];
            if (opt != null) opt.Value = this.jambWidth;

            opt = cat.Options["UseRabbetDepth", true];
            if (opt != null) opt.Value = this.useRabbetDepth;

            // The return value comes from persisting the whole configuration, and the base
            // WriteDefaults result is ignored.
            return cat.Configuration.PersistChanges();
        }

        /// <summary>Creates a copy of the current <see cref="WindowRepresentationProperties"/> object.</summary>
        /// <returns>A copy of the current object.</returns>
        public override object Clone()
        {
            return new WindowRepresentationProperties(this);
        }

        /// <summary>Implements the <see cref="ISerializable"/> interface and returns the data needed to serialize the object.</summary>
        /// <param name="info">The serializationInfo to populate with data.</param>
        /// <param name="context">The destination (see StreamingContext) for this serialization.</param>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
            // These keys must match the names read in the deserialization constructor; renaming
            // one breaks loading of existing files.
            info.AddValue("defaultRepresentationType", this.DefaultRepresentationType,  typeof(WindowRepresentationType));
            info.AddValue("lineDistance",              this.lineDist,                   typeof(double));
            info.AddValue("jambWidth",                 this.jambWidth,                  typeof(double));
            info.AddValue("useRabbetDepth",            this.useRabbetDepth,             typeof(bool));
        }

        /// <summary>Gets or sets the default representation type.</summary>
        public WindowRepresentationType DefaultRepresentationType
        {
            get { return this.defaultRepType; }
            set { this.defaultRepType = value; }
        }

        /// <summary>Gets or sets the line distance for double line representation.</summary>
        public double LineDistance
        {
            get { return this.lineDist; }
            set { this.lineDist = value; }
        }

        /// <summary>Gets or sets the jamb width for triple line representation.</summary>
        public double JambWidth
        {
            get { return this.jambWidth; }
            set { this.jambWidth = value; }
        }

        /// <summary>Gets or sets a value indicating whether to use the rabbet depth informaion from the parent construction.</summary>
        public bool UseRabbetDepth
        {
            get { return this.useRabbetDepth; }
            set { this.useRabbetDepth = value; }
        }

        /// <summary>Copies all values of this instance to another instance.</summary>
        /// <param name="destination">The destination, which receives the values from this instance.</param>
        private void CopyWindowPropertiesValuesTo(WindowRepresentationProperties destination)
        {
            destination.defaultRepType = this.defaultRepType;
            destination.lineDist       = this.lineDist;
            destination.jambWidth      = this.jambWidth;
            destination.useRabbetDepth = this.useRabbetDepth;
        }
    }
}
