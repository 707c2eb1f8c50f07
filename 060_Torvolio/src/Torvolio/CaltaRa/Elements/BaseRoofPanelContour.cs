using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Represents a standard roof panel contour (roof panel path with some properties).
    /// </summary>
    [Serializable]
    public class BaseRoofPanelContour : Path2
    {
        /// <summary>
        /// The version number (odd number to read something added since version 1.
        /// </summary>
        private int versionNumber;
        /// <summary>
        /// The roof panel position type.
        /// </summary>
        private BaseRoofPanelProperties.RoofPanelPositionType positionType;
        /// <summary>
        /// The roof panel type.
        /// </summary>
        private BaseRoofPanelProperties.RoofPanelType panelType;
        /// <summary>
        /// The peak power of the panel.
        /// </summary>
        private double peakPower;

        /// <summary>
        /// Current version number.
        /// </summary>
        private const int VERSION = 1;

        /// <summary>
        /// Ctor.
        /// </summary>
        public BaseRoofPanelContour()
        {
            // New contours default to a cladding-mounted solar module with no peak power.
            versionNumber = VERSION;
            positionType = BaseRoofPanelProperties.RoofPanelPositionType.OnCladding;
            panelType = BaseRoofPanelProperties.RoofPanelType.SolarModule;
            peakPower = 0.0;
        }

        /// <summary>
        /// Copy ctor.
        /// </summary>
        /// <param name="source">The source object.</param>
        public BaseRoofPanelContour(BaseRoofPanelContour source)
            : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            // A copy is always stamped with the current version, not the source's, because it will
            // be written in the current format.
            versionNumber = VERSION;
            positionType = source.positionType;
            panelType = source.panelType;
            peakPower = source.peakPower;
        }

        /// <summary>
        /// Deserialization ctor.
        /// </summary>
        /// <param name="info">The serialization info.</param>
        /// <param name="context">The streaming context.</param>
        protected BaseRoofPanelContour(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            versionNumber = info.GetInt32("Version");
            // Version 0 data holds only the position type; panel type and peak power keep their
            // defaults unless the version is at least 1.
            positionType = (BaseRoofPanelProperties.RoofPanelPositionType) info.GetInt32("PositionType");
            
            // default type for roofpanels
            panelType = BaseRoofPanelProperties.RoofPanelType.SolarModule;
            peakPower = 0.0;

            // A missing or unreadable entry is logged and the defaults above are kept; a failure
            // on peak power after the panel type was read leaves that type in place.
            try {
                if (versionNumber >= 1) {
                    panelType = (BaseRoofPanelProperties.RoofPanelType) info.GetInt32("PanelType");
                    peakPower = info.GetDouble("PeakPower");
                }
            }
            catch (Exception ex) {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Gets or sets the position type.
        /// </summary>
        public BaseRoofPanelProperties.RoofPanelPositionType PositionType
        {
            get
            {
                return positionType;
            }
            set
            {
                positionType = value;
            }
        }

        /// <summary>
        /// Gets or sets the type of the panel.
        /// </summary>
        public BaseRoofPanelProperties.RoofPanelType PanelType
        {
            get
            {
                return panelType;
            }
            set
            {
                panelType = value;
            }
        }

        /// <summary>
        /// Gets or sets the peak power of the panel.
        /// </summary>
        public double PeakPower
        {
            get
            {
                return peakPower;
            }
            set
            {
                peakPower = value;
            }
        }

        /// <summary>
        /// Overridden Clone method that creates a new object of the type BaseObject
        /// in memory that is a copy of the current instance.
        /// </summary>
        /// <returns>
        /// A new BaseObject object that is a copy of this instance.
        /// </returns>
        public override object Clone()
        {
            return new BaseRoofPanelContour(this);
        }

        #region ISerializable Members
        /// <summary>
        /// Populates a SerializationInfo with the data needed to serialize the target object.
        /// </summary>
        /// <param name="info">The System.Runtime.Serialization.SerializationInfo to populate with data.</param>
        /// <param name="context">The destination (see System.Runtime.Serialization.StreamingContext) for this serialization.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // set the version number
            versionNumber = VERSION;
            // The version is reset before writing, so a contour read from old data is always saved
            // with all current fields.
            base.GetObjectData(info, context);

            info.AddValue("Version", versionNumber);
            info.AddValue("PositionType", (int) positionType);
            info.AddValue("PanelType", (int)panelType);
            info.AddValue("PeakPower", peakPower);
        }
        #endregion
    }
}
