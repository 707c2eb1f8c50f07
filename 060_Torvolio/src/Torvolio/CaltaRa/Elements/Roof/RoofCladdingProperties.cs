/*
 * Stores nineteen roof cladding values (overhangs, gutter, verge tiles, ridge tiles, valley
 * flashing, an internal layer and a cladding type) and moves them between instances, a
 * serialization stream and a configuration store. Copying in either direction, and Clone through
 * the copy constructor, all go through the private CopyValues, which copies every field.
 * GetObjectData writes named keys that the protected constructor reads back under the same names,
 * so the two key lists must stay in step. ReadDefaults and WriteDefaults map eighteen of the
 * fields to options in a CladdingProperties subcategory; the cladding type never enters that
 * store.
 */
using System;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;

namespace Torvolio.CaltaRa.Elements.Roof
{
    /// <summary>
    ///     Holds the settings of the roof cladding dialog.
    /// </summary>
    [Serializable]
    [ClassVersion(RoofCladdingProperties.CurrentVersion)]
    public class RoofCladdingProperties : CyDialogData, ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Assigned to DataVersion when saving. When loading, the class version reported for this
        /// type must be at least this number before the cladding type, page dialog and data version
        /// are read.
        /// </summary>
        private const int CurrentVersion = 100;

        /// <summary>
        /// This field has no initializer, so a new instance starts with a verge overhang of 0.0,
        /// unlike the other sizes.
        /// </summary>
        private double vergeOverhang;

        /// <summary>
        /// These initializers are the values of a freshly constructed instance. ReadDefaults uses
        /// its own fallbacks when an option exists but holds null, and some of them differ; this
        /// one falls back to 0.15 there, not 0.08.
        /// </summary>
        private double claddingThickness = 0.08;

        private double gutterOverhang = 0.02;

        private bool withGuttering = true;

        private double gutterDiameter = 0.12;

        private double gutterOffset = 0.04;

        private bool withVergeTiles = true;

        private double vergeTilesWidth = 0.05;

        private double vergeTilesHeight = 0.1;

        private bool withRidgeTiles = true;

        private double ridgeTilesDiameter = 0.12;

        private bool withValleyFlashing = true;

        private double valleyFlushingWidth = 0.05;

        private double valleyFlushingOffset = 0.035;

        private double valleyFlushingThickness = 0.05;

        /// <summary>
        /// The internal layer group is the only one whose ReadDefaults fallbacks (0.26 and 0.012)
        /// match these initializers.
        /// </summary>
        private bool withInternal = true;

        private double internalDistance = 0.26;

        private double internalThickness = 0.012;

        /// <summary>
        /// No initializer, so a new instance holds the enum's zero value. ReadDefaults and
        /// WriteDefaults do not touch this field, so its value only travels through serialization
        /// and copying.
        /// </summary>
        private RoofCladdingType claddingType;

        /// <summary>
        ///     Initializes a new instance of the <see cref="RoofCladdingProperties" /> class.
        /// </summary>
        public RoofCladdingProperties()
        {
        }

        /// <summary>
        /// Delegates to CopyValuesFrom, so a null source throws BaseArgumentNullException instead
        /// of giving an empty copy.
        /// </summary>
        public RoofCladdingProperties(RoofCladdingProperties source)
        {
            CopyValuesFrom(source);
        }

        /// <summary>
        /// Deserialization constructor. Each key must exist in the stream, because
        /// SerializationInfo.GetValue throws for a missing name. The first eighteen values are read
        /// unconditionally and the casts unbox them to their field types.
        /// </summary>
        protected RoofCladdingProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            try
            {
                claddingThickness = (double)info.GetValue("CladdingThickness", typeof(double));
                gutterOverhang = (double)info.GetValue("GutterOverhang", typeof(double));
                vergeOverhang = (double)info.GetValue("VergeOverhang", typeof(double));
                // The stream key is "WithGutter" even though the field is withGuttering;
                // GetObjectData writes the same key.
                withGuttering = (bool)info.GetValue("WithGutter", typeof(bool));
                gutterDiameter = (double)info.GetValue("GutterDiameter", typeof(double));
                gutterOffset = (double)info.GetValue("GutterOffset", typeof(double));
                withVergeTiles = (bool)info.GetValue("WithVergeTiles", typeof(bool));
                vergeTilesWidth = (double)info.GetValue("VergeTilesWidth", typeof(double));
                vergeTilesHeight = (double)info.GetValue("VergeTilesHeight", typeof(double));
                withRidgeTiles = (bool)info.GetValue("WithRidgeTiles", typeof(bool));
                ridgeTilesDiameter = (double)info.GetValue("RidgeTilesDiameter", typeof(double));
                withValleyFlashing = (bool)info.GetValue("WithValleyFlashing", typeof(bool));
                valleyFlushingWidth = (double)info.GetValue("ValleyFlushingWidth", typeof(double));
                valleyFlushingOffset = (double)info.GetValue("ValleyFlushingOffset", typeof(double));
                valleyFlushingThickness = (double)info.GetValue("ValleyFlushingThickness", typeof(double));
                withInternal = (bool)info.GetValue("WithInternal", typeof(bool));
                internalDistance = (double)info.GetValue("InternalDistance", typeof(double));
                internalThickness = (double)info.GetValue("InternalThickness", typeof(double));
                // The check compares the class version that Util reports for this type's full name
                // with CurrentVersion (100). It does not use a version stored in the stream. If
                // the check fails, the cladding type, page dialog and data version keep their
                // constructor values.
                if (Util.GetCurrentClassVersion(GetType().FullName) >= CurrentVersion)
                {
                    // GetObjectData adds the cladding type as an enum value. It is read back as an
                    // Int32 and cast back to the enum.
                    claddingType = (RoofCladdingType)info.GetInt32("CladdingType");
                    // preferedPageDialog and DataVersion are inherited members. Both keys have to
                    // be present in the stream, or GetValue throws.
                    preferedPageDialog = (PageDialogType)info.GetValue("PreferedPageDialog", typeof(PageDialogType));
                    DataVersion = (int)info.GetValue("DataVersion", typeof(int));
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Fills this instance from source. The as-cast turns both a null source and a source of
        /// another dialog data type into null.
        /// </summary>
        public override void CopyValuesFrom(CyDialogData source)
        {
            RoofCladdingProperties roofCladdingProperties = source as RoofCladdingProperties;
            if (roofCladdingProperties == null)
            {
                // Thrown for a wrong type as well as for null, and the parameter name given is
                // "sourceProps".
                throw new BaseArgumentNullException("sourceProps");
            }
            // Argument order is target first: this instance receives the values.
            CopyValues(this, roofCladdingProperties);
        }

        /// <summary>
        ///     See description in base class (<see cref="T:Torvolio.CyGUI.Base.CyDialogData" />).
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // The as-cast result and the is-test agree, so a null destination and a destination of
            // another type both reach the throw below.
            RoofCladdingProperties roofCladdingProperties = destination as RoofCladdingProperties;
            if (!(destination is RoofCladdingProperties))
            {
                throw new BaseArgumentNullException("destinationProps");
            }
            // Reversed order compared with CopyValuesFrom: the destination is the target and this
            // instance is the source.
            CopyValues(roofCladdingProperties, this);
        }

        /// <summary>
        ///     Is used to get custom values for serialization.
        /// </summary>
        /// <param name="info">Stores all the data needed to serialize or deserialize an object.</param>
        /// <param name="context">This instance preserves context info about a serialized stream.</param>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // Set before the base call, so the base implementation sees version 100 whatever value
            // was loaded earlier.
            DataVersion = CurrentVersion;
            base.GetObjectData(info, context);
            info.AddValue("CladdingThickness", claddingThickness);
            info.AddValue("GutterOverhang", gutterOverhang);
            info.AddValue("VergeOverhang", vergeOverhang);
            info.AddValue("WithGutter", withGuttering);
            info.AddValue("GutterDiameter", gutterDiameter);
            info.AddValue("GutterOffset", gutterOffset);
            info.AddValue("WithVergeTiles", withVergeTiles);
            info.AddValue("VergeTilesWidth", vergeTilesWidth);
            info.AddValue("VergeTilesHeight", vergeTilesHeight);
            info.AddValue("WithRidgeTiles", withRidgeTiles);
            info.AddValue("RidgeTilesDiameter", ridgeTilesDiameter);
            info.AddValue("WithValleyFlashing", withValleyFlashing);
            info.AddValue("ValleyFlushingWidth", valleyFlushingWidth);
            info.AddValue("ValleyFlushingOffset", valleyFlushingOffset);
            info.AddValue("ValleyFlushingThickness", valleyFlushingThickness);
            info.AddValue("WithInternal", withInternal);
            info.AddValue("InternalDistance", internalDistance);
            info.AddValue("InternalThickness", internalThickness);
            // Added last. The constructor reads this key only inside its version check.
            info.AddValue("CladdingType", claddingType);
        }

        /// <summary>
        /// Built through the copy constructor, so the clone gets exactly the nineteen fields that
        /// CopyValues handles. Inherited state such as preferedPageDialog and DataVersion is not
        /// copied by CopyValues.
        /// </summary>
        public override object Clone()
        {
            RoofCladdingProperties roofCladdingProperties = new RoofCladdingProperties(this);
            return roofCladdingProperties;
        }

        /// <summary>
        /// Loads the eighteen non-type fields from the CladdingProperties subcategory of the
        /// supplied configuration category. A missing option leaves its field unchanged and clears
        /// the result, but reading carries on with the remaining options. An option that exists
        /// with a null value sets the field to a fallback. A null configuration category returns
        /// false. A missing subcategory reads nothing and leaves the result true.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Starts true and is only ever set to false, so true means every looked-up option was
            // found.
            bool result = true;
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory != null)
            {
                CyConfigCategory cyConfigCategory = configCategory.FindCategory("CladdingProperties");
                if (cyConfigCategory != null)
                {
                    CyConfigOption cyConfigOption = cyConfigCategory.Options["CladdingThickness"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        // Example: an existing option holding null gives claddingThickness = 0.15,
                        // while an absent option keeps whatever value was there before. A non-null
                        // value that is not a boxed double makes the unboxing cast throw
                        // InvalidCastException.
                        claddingThickness = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.15);
                    }
                    cyConfigOption = cyConfigCategory.Options["GutterOverhang"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        gutterOverhang = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.1);
                    }
                    cyConfigOption = cyConfigCategory.Options["VergeOverhang"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        vergeOverhang = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.1);
                    }
                    cyConfigOption = cyConfigCategory.Options["WithGutter"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        // Boolean options fall back to true when their value is null. This matches
                        // the true initializers of all four flags.
                        withGuttering = (cyConfigOption.Value == null || (bool)cyConfigOption.Value);
                    }
                    cyConfigOption = cyConfigCategory.Options["GutterDiameter"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        // Most size options share a fallback of 0.1, so a null GutterDiameter
                        // gives 0.1 where a new instance would hold 0.12.
                        gutterDiameter = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.1);
                    }
                    cyConfigOption = cyConfigCategory.Options["GutterOffset"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        gutterOffset = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.1);
                    }
                    cyConfigOption = cyConfigCategory.Options["WithVergeTiles"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        withVergeTiles = (cyConfigOption.Value == null || (bool)cyConfigOption.Value);
                    }
                    cyConfigOption = cyConfigCategory.Options["VergeTilesWidth"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        vergeTilesWidth = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.1);
                    }
                    cyConfigOption = cyConfigCategory.Options["VergeTilesHeight"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        vergeTilesHeight = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.1);
                    }
                    cyConfigOption = cyConfigCategory.Options["WithRidgeTiles"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        withRidgeTiles = (cyConfigOption.Value == null || (bool)cyConfigOption.Value);
                    }
                    cyConfigOption = cyConfigCategory.Options["RidgeTilesDiameter"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        ridgeTilesDiameter = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.1);
                    }
                    cyConfigOption = cyConfigCategory.Options["WithValleyFlashing"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        withValleyFlashing = (cyConfigOption.Value == null || (bool)cyConfigOption.Value);
                    }
                    cyConfigOption = cyConfigCategory.Options["ValleyFlushingWidth"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        valleyFlushingWidth = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.1);
                    }
                    cyConfigOption = cyConfigCategory.Options["ValleyFlushingOffset"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        valleyFlushingOffset = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.1);
                    }
                    cyConfigOption = cyConfigCategory.Options["ValleyFlushingThickness"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        valleyFlushingThickness = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.1);
                    }
                    cyConfigOption = cyConfigCategory.Options["WithInternal"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        withInternal = (cyConfigOption.Value == null || (bool)cyConfigOption.Value);
                    }
                    cyConfigOption = cyConfigCategory.Options["InternalDistance"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        // Here the fallback equals the initializer, so a null value and a fresh
                        // instance agree.
                        internalDistance = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.26);
                    }
                    cyConfigOption = cyConfigCategory.Options["InternalThickness"];
                    if (cyConfigOption == null)
                    {
                        result = false;
                    }
                    else
                    {
                        internalThickness = ((cyConfigOption.Value != null) ? ((double)cyConfigOption.Value) : 0.012);
                    }
                }
            }
            else
            {
                // Reached only when the event args carry no configuration category at all.
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Stores the eighteen non-type fields as options under CladdingProperties and returns
        /// whatever PersistChanges reports. The subcategory is created and added when absent, so a
        /// first write on an empty configuration still succeeds. A null configuration category
        /// returns false and writes nothing.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory != null)
            {
                CyConfigCategory cyConfigCategory = configCategory.FindCategory("CladdingProperties");
                if (cyConfigCategory == null)
                {
                    // The new subcategory is attached to the parent before any options are set.
                    // Later lookups therefore find it through FindCategory.
                    cyConfigCategory = new CyConfigCategory("CladdingProperties");
                    configCategory.Categories.Add(cyConfigCategory);
                }
                // The second indexer argument true is used on every lookup here. ReadDefaults uses
                // the single-argument form.
                CyConfigOption cyConfigOption = cyConfigCategory.Options["CladdingThickness", true];
                // Every option that exists or was just created receives the current value.
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = claddingThickness;
                }
                cyConfigOption = cyConfigCategory.Options["GutterOverhang", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = gutterOverhang;
                }
                cyConfigOption = cyConfigCategory.Options["VergeOverhang", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = vergeOverhang;
                }
                // Written under "WithGutter", the key that ReadDefaults reads.
                cyConfigOption = cyConfigCategory.Options["WithGutter", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = withGuttering;
                }
                cyConfigOption = cyConfigCategory.Options["GutterDiameter", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = gutterDiameter;
                }
                cyConfigOption = cyConfigCategory.Options["GutterOffset", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = gutterOffset;
                }
                cyConfigOption = cyConfigCategory.Options["WithVergeTiles", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = withVergeTiles;
                }
                cyConfigOption = cyConfigCategory.Options["VergeTilesWidth", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = vergeTilesWidth;
                }
                cyConfigOption = cyConfigCategory.Options["VergeTilesHeight", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = vergeTilesHeight;
                }
                cyConfigOption = cyConfigCategory.Options["WithRidgeTiles", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = withRidgeTiles;
                }
                cyConfigOption = cyConfigCategory.Options["RidgeTilesDiameter", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = ridgeTilesDiameter;
                }
                cyConfigOption = cyConfigCategory.Options["WithValleyFlashing", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = withValleyFlashing;
                }
                cyConfigOption = cyConfigCategory.Options["ValleyFlushingWidth", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = valleyFlushingWidth;
                }
                cyConfigOption = cyConfigCategory.Options["ValleyFlushingOffset", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = valleyFlushingOffset;
                }
                cyConfigOption = cyConfigCategory.Options["ValleyFlushingThickness", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = valleyFlushingThickness;
                }
                cyConfigOption = cyConfigCategory.Options["WithInternal", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = withInternal;
                }
                cyConfigOption = cyConfigCategory.Options["InternalDistance", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = internalDistance;
                }
                cyConfigOption = cyConfigCategory.Options["InternalThickness", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = internalThickness;
                }
                // Persisting happens once, after all eighteen options are set. A failed persist
                // still leaves the in-memory options updated.
                return configCategory.Configuration.PersistChanges();
            }
            return false;
        }

        /// <summary>
        /// These properties store and return the fields directly, with no range check or change
        /// notification. Negative or NaN sizes are accepted as given.
        /// </summary>
        public double CladdingThickness
        {
            get
            {
                return claddingThickness;
            }
            set
            {
                claddingThickness = value;
            }
        }

        public double GutterOverhang
        {
            get
            {
                return gutterOverhang;
            }
            set
            {
                gutterOverhang = value;
            }
        }

        public double VergeOverhang
        {
            get
            {
                return vergeOverhang;
            }
            set
            {
                vergeOverhang = value;
            }
        }

        public bool WithGuttering
        {
            get
            {
                return withGuttering;
            }
            set
            {
                withGuttering = value;
            }
        }

        public double GutterDiameter
        {
            get
            {
                return gutterDiameter;
            }
            set
            {
                gutterDiameter = value;
            }
        }

        public double GutterOffset
        {
            get
            {
                return gutterOffset;
            }
            set
            {
                gutterOffset = value;
            }
        }

        public bool WithVergeTiles
        {
            get
            {
                return withVergeTiles;
            }
            set
            {
                withVergeTiles = value;
            }
        }

        public double VergeTilesWidth
        {
            get
            {
                return vergeTilesWidth;
            }
            set
            {
                vergeTilesWidth = value;
            }
        }

        public double VergeTilesHeight
        {
            get
            {
                return vergeTilesHeight;
            }
            set
            {
                vergeTilesHeight = value;
            }
        }

        public bool WithRidgeTiles
        {
            get
            {
                return withRidgeTiles;
            }
            set
            {
                withRidgeTiles = value;
            }
        }

        public double RidgeTilesDiameter
        {
            get
            {
                return ridgeTilesDiameter;
            }
            set
            {
                ridgeTilesDiameter = value;
            }
        }

        public bool WithValleyFlashing
        {
            get
            {
                return withValleyFlashing;
            }
            set
            {
                withValleyFlashing = value;
            }
        }

        public double ValleyFlushingWidth
        {
            get
            {
                return valleyFlushingWidth;
            }
            set
            {
                valleyFlushingWidth = value;
            }
        }

        public double ValleyFlushingOffset
        {
            get
            {
                return valleyFlushingOffset;
            }
            set
            {
                valleyFlushingOffset = value;
            }
        }

        public double ValleyFlushingThickness
        {
            get
            {
                return valleyFlushingThickness;
            }
            set
            {
                valleyFlushingThickness = value;
            }
        }

        public bool WithInternal
        {
            get
            {
                return withInternal;
            }
            set
            {
                withInternal = value;
            }
        }

        public double InternalDistance
        {
            get
            {
                return internalDistance;
            }
            set
            {
                internalDistance = value;
            }
        }

        public double InternalThickness
        {
            get
            {
                return internalThickness;
            }
            set
            {
                internalThickness = value;
            }
        }

        /// <summary>
        /// The only property whose value is saved by serialization and copying but not by the
        /// defaults methods.
        /// </summary>
        public RoofCladdingType CladdingType
        {
            get
            {
                return claddingType;
            }
            set
            {
                claddingType = value;
            }
        }

        /// <summary>
        /// Copies all nineteen fields from source to target. Some lines read a field and others
        /// read a property, but the properties are plain pass-throughs, so the result is the same.
        /// Inherited dialog state is not copied. A field added to the class must also be added here
        /// and to both serialization methods.
        /// </summary>
        private static void CopyValues(RoofCladdingProperties target, RoofCladdingProperties source)
        {
            target.claddingThickness = source.claddingThickness;
            target.gutterOverhang = source.GutterOverhang;
            target.vergeOverhang = source.VergeOverhang;
            target.withGuttering = source.WithGuttering;
            target.gutterDiameter = source.GutterDiameter;
            target.gutterOffset = source.GutterOffset;
            target.withVergeTiles = source.WithVergeTiles;
            target.vergeTilesWidth = source.VergeTilesWidth;
            target.vergeTilesHeight = source.VergeTilesHeight;
            target.withRidgeTiles = source.WithRidgeTiles;
            target.ridgeTilesDiameter = source.RidgeTilesDiameter;
            target.withValleyFlashing = source.WithValleyFlashing;
            target.valleyFlushingWidth = source.ValleyFlushingWidth;
            target.valleyFlushingOffset = source.ValleyFlushingOffset;
            target.valleyFlushingThickness = source.ValleyFlushingThickness;
            // Read directly from the fields, with the same result as the matching properties.
            target.withInternal = source.withInternal;
            target.internalDistance = source.internalDistance;
            target.internalThickness = source.internalThickness;
            // Copied here, so Clone and both copy methods keep the cladding type even though the
            // defaults store does not.
            target.claddingType = source.claddingType;
        }
    }
}
