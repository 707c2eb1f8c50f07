/*
 * Holds the drawing settings for door openings: the door symbol type, single or double door lines
 * and their spacing, a predefined representation, how side parts are drawn, and whether the door
 * opens in 3D and at what angle. The ten fields move through four paths that must stay in step.
 * The copy constructor and CopyValuesTo both go through CopyFieldsTo. GetObjectData writes what
 * the serialization constructor reads back by version. WriteDefaults stores under the same keys
 * that ReadDefaults loads, so a new field has to be added in all four places with matching names.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Openings
{
    /// <summary>
    /// The serialization constructor branches on base.DataVersion at 11 and at anything above 11,
    /// so this version and those checks belong together.
    /// </summary>
    [Serializable]
    [ClassVersion(12)]
    public class DoorRepresentationProperties : OpeningRepresentationProperties, ICyDialogPageProvider
    {
        /// <summary>
        /// These values are serialized with the object, so renumbering them changes how stored data
        /// is read back.
        /// </summary>
        public enum DoorRepresentationType
        {
            None = 0,
            Simplified = 1,
            Default = 2
        }

        /// <summary>
        /// Matches the fallback that ReadDefaults uses when the configuration has no entry.
        /// </summary>
        private DoorRepresentationType defaultRepresentationType = DoorRepresentationType.Default;

        private const DoorRepresentationType DefaultDefaultRepresentationType = DoorRepresentationType.Default;

        private bool doubleLineDoor;

        private const bool DefaultDoubleLineDoor = false;

        private double lineDistance = 0.04;

        private const double DefaultLineDistance = 0.04;

        private PredefinedRepresentationType predefinedRepresentation;

        /// <summary>
        /// Side parts reuse the window representation types. Serialization and the configuration
        /// both store this as an integer, and ReadDefaults falls back to the integer 1.
        /// </summary>
        private WindowRepresentationProperties.WindowRepresentationType sidePartRepresentationType = WindowRepresentationProperties.WindowRepresentationType.SingleLine;

        private const int DefaultPredefinedRepresentation = 0;

        private double sidePartLineDistance = 0.08;

        private const int DefaultSidePartRepresentationType = 1;

        private double sidePartJambWidth = 0.12;

        private const double DefaultSidePartLineDistance = 0.08;

        private bool sidePartUseRabbetDepth;

        private const double DefaultSidePartJambWidth = 0.12;

        private const bool DefaultSidePartUseRabbetDepth = false;

        private bool open3D;

        /// <summary>
        /// π/3 radians, which is 60 degrees. The same value is restored for data at version 11 or
        /// lower and is the ReadDefaults fallback.
        /// </summary>
        private double openingAngle = Math.PI / 3.0;

        private const double DefaultOpeningAngle = Math.PI / 3.0;

        public DoorRepresentationType DefaultRepresentationType
        {
            get
            {
                return defaultRepresentationType;
            }
            set
            {
                defaultRepresentationType = value;
            }
        }

        public bool DoubleLineDoor
        {
            get
            {
                return doubleLineDoor;
            }
            set
            {
                doubleLineDoor = value;
            }
        }

        public double LineDistance
        {
            get
            {
                return lineDistance;
            }
            set
            {
                lineDistance = value;
            }
        }

        public PredefinedRepresentationType PredefinedRepresentation
        {
            get
            {
                return predefinedRepresentation;
            }
            set
            {
                predefinedRepresentation = value;
            }
        }

        public WindowRepresentationProperties.WindowRepresentationType SidePartRepresentationType
        {
            get
            {
                return sidePartRepresentationType;
            }
            set
            {
                sidePartRepresentationType = value;
            }
        }

        public double SidePartLineDistance
        {
            get
            {
                return sidePartLineDistance;
            }
            set
            {
                sidePartLineDistance = value;
            }
        }

        public double SidePartJambWidth
        {
            get
            {
                return sidePartJambWidth;
            }
            set
            {
                sidePartJambWidth = value;
            }
        }

        public bool SidePartUseRabbetDepth
        {
            get
            {
                return sidePartUseRabbetDepth;
            }
            set
            {
                sidePartUseRabbetDepth = value;
            }
        }

        /// <summary>
        /// The value is in radians, as the π/3 default shows.
        /// </summary>
        [AssignableProperty(typeof(Torvolio.CyCore.ResourceHelper), "strAngle")]
        public double OpeningAngle
        {
            get
            {
                return openingAngle;
            }
            set
            {
                openingAngle = value;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strOpenIn3D")]
        public bool Open3D
        {
            get
            {
                return open3D;
            }
            set
            {
                open3D = value;
            }
        }

        /// <summary>
        /// New instances are tied to BaseDoor with 0 as the second base argument and draw inner and
        /// outer edges as solid lines. The measure line length of 0.5 is set both as the default
        /// and as the current value.
        /// </summary>
        public DoorRepresentationProperties()
            : base(typeof(BaseDoor), 0)
        {
            base.InnerEdgeLineProps.LineStyle = Torvolio.CyGUI.Drawing.LineStyle.SolidLine;
            base.OuterEdgeLineProps.LineStyle = Torvolio.CyGUI.Drawing.LineStyle.SolidLine;
            defaultMeasureLineLength = 0.5;
            MeasureLineLength = defaultMeasureLineLength;
        }

        /// <summary>
        /// The base copy constructor copies the inherited state, then CopyFieldsTo copies the ten
        /// door fields.
        /// </summary>
        public DoorRepresentationProperties(DoorRepresentationProperties source)
            : base(source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            source.CopyFieldsTo(this);
        }

        /// <summary>
        /// Reads in version bands. Every version has the first three fields. Version 11 and above
        /// add the side part block, and versions above 11 also add open3D and openingAngle and
        /// return early. For example, DataVersion 11 reads the side part block, skips the second
        /// block and falls through to the 0.5 measure line length and π/3 angle, while open3D stays
        /// false.
        /// </summary>
        protected DoorRepresentationProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)

        {
            defaultRepresentationType = (DoorRepresentationType)info.GetValue("defaultRepresentationType", typeof(DoorRepresentationType));
            doubleLineDoor = (bool)info.GetValue("doubleLineDoor", typeof(bool));
            lineDistance = (double)info.GetValue("lineDistance", typeof(double));
            if (base.DataVersion >= 11)
            {
                // A missing entry is logged instead of thrown, so loading goes on. Fields after
                // the failing read keep the values they already had.
                try
                {
                    predefinedRepresentation = (PredefinedRepresentationType)info.GetInt32("predefinedRepresentation");
                    sidePartRepresentationType = (WindowRepresentationProperties.WindowRepresentationType)info.GetInt32("sidePartRepresentationType");
                    sidePartLineDistance = info.GetDouble("sidePartLineDistance");
                    sidePartJambWidth = info.GetDouble("sidePartJambWidth");
                    sidePartUseRabbetDepth = info.GetBoolean("sidePartUseRabbetDepth");
                }
                catch (System.Runtime.Serialization.SerializationException e)
                {
                    Logging.Log(this, e);
                }
            }
            if (base.DataVersion > 11)
            {
                try
                {
                    open3D = info.GetBoolean("open3D");
                    openingAngle = info.GetDouble("openingAngle");
                }
                catch (System.Runtime.Serialization.SerializationException e2)
                {
                    Logging.Log(this, e2);
                }
                // Stored data above version 11 carries its own angle, so the fallback assignments
                // below are skipped.
                return;
            }
            defaultMeasureLineLength = 0.5;
            openingAngle = Math.PI / 3.0;
        }

        /// <summary>
        /// Copying onto itself does nothing, and a null destination throws. Only another
        /// DoorRepresentationProperties is accepted: the base part is copied first, then the door
        /// fields. Any other type throws an argument exception.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }
            if ((object)destination is DoorRepresentationProperties doorRepresentationProperties)
            {
                base.CopyValuesTo(destination);
                CopyFieldsTo(doorRepresentationProperties);
                return;
            }
            throw new BaseArgumentException("Parameter has not type 'DoorRepresentationProperties'.", "destination");
        }

        /// <summary>
        /// Raises the adding and added events back to back with the same arguments. Subscribers
        /// supply the pages, and the method always reports success.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
            FireAddingDialogPages(e);
            FireAddedDialogPages(e);
            return true;
        }

        /// <summary>
        /// Base defaults are read first, even if the category then turns out to be null. In that
        /// case false is returned and this class's fields stay unchanged. Each missing key falls
        /// back to a literal default, such as 0.04 for the line distance and π/3 for the angle.
        /// </summary>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.ReadDefaults(eventArgs);
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory == null)
            {
                return false;
            }
            defaultRepresentationType = configCategory.GetValue("DefaultRepresentationType", DoorRepresentationType.Default);
            doubleLineDoor = configCategory.GetValue("DoubleLineDoor", false);
            lineDistance = configCategory.GetValue("LineDistance", 0.04);
            // These two enums are stored as integers and cast back here, as WriteDefaults writes
            // them. DefaultRepresentationType is stored as the enum itself.
            predefinedRepresentation = (PredefinedRepresentationType)configCategory.GetValue("PredefinedRepresentation", 0);
            sidePartRepresentationType = (WindowRepresentationProperties.WindowRepresentationType)configCategory.GetValue("SidePartRepresentationType", 1);
            sidePartLineDistance = configCategory.GetValue("SidePartLineDistance", 0.08);
            sidePartJambWidth = configCategory.GetValue("SidePartJambWidth", 0.12);
            sidePartUseRabbetDepth = configCategory.GetValue("SidePartUseRabbetDepth", false);
            // These two keys are lower-case, unlike the others. WriteDefaults uses the same
            // spelling, and changing only one side would lose the stored value.
            open3D = configCategory.GetValue("open3D", false);
            openingAngle = configCategory.GetValue("openingAngle", Math.PI / 3.0);
            return true;
        }

        /// <summary>
        /// Mirrors ReadDefaults key by key. The return value is whether the configuration persisted
        /// the changes. A null category returns false after the base has already written its part.
        /// </summary>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.WriteDefaults(eventArgs);
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory == null)
            {
                return false;
            }
            configCategory.SetValue("DefaultRepresentationType", defaultRepresentationType);
            configCategory.SetValue("DoubleLineDoor", doubleLineDoor);
            configCategory.SetValue("LineDistance", lineDistance);
            configCategory.SetValue("PredefinedRepresentation", (int)predefinedRepresentation);
            configCategory.SetValue("SidePartRepresentationType", (int)sidePartRepresentationType);
            configCategory.SetValue("SidePartLineDistance", sidePartLineDistance);
            configCategory.SetValue("SidePartJambWidth", sidePartJambWidth);
            configCategory.SetValue("SidePartUseRabbetDepth", sidePartUseRabbetDepth);
            configCategory.SetValue("open3D", Open3D);
            configCategory.SetValue("openingAngle", openingAngle);
            return configCategory.Configuration.PersistChanges();
        }

        public override object Clone()
        {
            return new DoorRepresentationProperties(this);
        }

        /// <summary>
        /// Entry names and types must match the serialization constructor: the two enums written as
        /// int are read back with GetInt32.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("defaultRepresentationType", defaultRepresentationType);
            info.AddValue("doubleLineDoor", doubleLineDoor);
            info.AddValue("lineDistance", lineDistance);
            info.AddValue("predefinedRepresentation", (int)predefinedRepresentation);
            info.AddValue("sidePartRepresentationType", (int)sidePartRepresentationType);
            info.AddValue("sidePartLineDistance", sidePartLineDistance);
            info.AddValue("sidePartJambWidth", sidePartJambWidth);
            info.AddValue("sidePartUseRabbetDepth", sidePartUseRabbetDepth);
            info.AddValue("open3D", Open3D);
            info.AddValue("openingAngle", openingAngle);
        }

        /// <summary>
        /// Shared by the copy constructor and CopyValuesTo. It assigns fields directly and bypasses
        /// the property setters.
        /// </summary>
        private void CopyFieldsTo(DoorRepresentationProperties destination)
        {
            destination.defaultRepresentationType = defaultRepresentationType;
            destination.doubleLineDoor = doubleLineDoor;
            destination.lineDistance = lineDistance;
            destination.predefinedRepresentation = predefinedRepresentation;
            destination.sidePartRepresentationType = sidePartRepresentationType;
            destination.sidePartLineDistance = sidePartLineDistance;
            destination.sidePartJambWidth = sidePartJambWidth;
            destination.sidePartUseRabbetDepth = sidePartUseRabbetDepth;
            destination.open3D = open3D;
            destination.openingAngle = openingAngle;
        }
    }
}
