using System;
using System.Runtime.Serialization;

using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.RoofPanels
{
    /// <summary>
    /// Roof panel properties.
    /// </summary>
    [Serializable]
    [ClassVersion(10)]
    public class RoofPanelRepresentationProperties :
        Torvolio.CyCore.BaseProperties,
        ICyDialogDefaultsProvider,
        ICyDialogPageProvider
    {
        #region private fields

        private readonly LineProperties m_lineProps = null;
        private readonly HatchFillProperties m_fillProps = null;

        #endregion private fields

        #region constants

        private const int m_dataVersion = 10;

        #endregion constants

        #region constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="RoofPanelRepresentationProperties"/> class.
        /// </summary>
        /// <param name="baseObjectType">Base type of the object.</param>
        /// <param name="subType">Subtype identifier of the target object.</param>
        public RoofPanelRepresentationProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            // The version is stamped at construction as well as before saving; GetObjectData sets
            // it again.
            this.DataVersion = m_dataVersion;

            m_lineProps = new LineProperties();
            m_fillProps = new HatchFillProperties();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RoofPanelRepresentationProperties"/> class, copying the specified source.
        /// </summary>
        /// <param name="source">Source object to copy the properties of.</param>
        /// <exception cref="BaseArgumentNullException">If parameter 'source' is null.</exception>
        public RoofPanelRepresentationProperties(RoofPanelRepresentationProperties source)
            : base(source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            // Deep copies are made through the copy constructors, so a clone never shares line or
            // fill settings with its source.
            m_lineProps = new LineProperties(source.m_lineProps);
            m_fillProps = new HatchFillProperties(source.m_fillProps);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RoofPanelRepresentationProperties"/> class using data from
        /// a <see cref="SerializationInfo" /> structure.
        /// </summary>
        /// <param name="info">Serialized information.</param>
        /// <param name="context">Serializing context.</param>
        protected RoofPanelRepresentationProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            m_lineProps = (LineProperties)info.GetValue("lineProps", typeof(LineProperties));
            // Older data stores plain fill properties, which are wrapped into hatch fill
            // properties; data saved by this class itself is stamped 10 but stores hatch fill
            // properties, which are used as they are.
            object fillValue = info.GetValue("fillProps", typeof(object));
            if (this.DataVersion > 10 || fillValue is HatchFillProperties)
            {
                m_fillProps = (HatchFillProperties)fillValue;
            }
            else
            {
                m_fillProps = new HatchFillProperties((FillProperties)fillValue);
            }
        }

        #endregion constructors

        #region methods

        /// <summary>
        /// Copies the values of this instance to the specified destination.
        /// </summary>
        /// <param name="destination">Destination to copy the values to.</param>
        /// <exception cref="BaseArgumentNullException">If parameter 'destination' is null.</exception>
        /// <exception cref="BaseArgumentException">If parameter 'destination' has invalid type.</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            else if (destination == this)
            {
                return;
            }

            RoofPanelRepresentationProperties roofDst = destination as RoofPanelRepresentationProperties;
            if (roofDst == null)
            {
                throw new BaseArgumentException("Parameter has not type 'RoofPanelRepresentationProperties'.", "destination");
            }

            // Unlike the solar class, this never calls base.CopyValuesTo, so only the line and
            // fill settings are copied to the destination.
            this.copyValues(roofDst);
        }

        /// <summary>
        /// Reads the default values from the configuration.
        /// </summary>
        /// <param name="eventArgs">Event arguments for the event.</param>
        /// <returns>True if the values were read successfully.</returns>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            if (eventArgs.ConfigCategory == null)
            {
                return false;
            }

            // The line and fill settings read from the same category, so the keys they use must
            // not collide.
            m_lineProps.ReadDefaults(eventArgs);
            m_fillProps.ReadDefaults(eventArgs);
            return true;
        }

        /// <summary>
        /// Writes the default values into the configuration.
        /// </summary>
        /// <param name="eventArgs">Event arguments for the event.</param>
        /// <returns>True if the values were written successfully.</returns>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory catConfig = eventArgs.ConfigCategory;
            if (catConfig == null)
            {
                return false;
            }

            m_lineProps.WriteDefaults(eventArgs);
            m_fillProps.WriteDefaults(eventArgs);
            return catConfig.Configuration.PersistChanges();
        }

        /// <summary>
        /// Called to add dialog pages to the dialog.
        /// </summary>
        /// <param name="args">Event arguments.</param>
        /// <returns>True if the pages were added successfully.</returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
            
            FireAddingDialogPages(eventArgs);
            FireAddedDialogPages(eventArgs);

            return true;
        }

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>The clone of the object.</returns>
        public override object Clone()
        {
            return new RoofPanelRepresentationProperties(this);
        }

        /// <summary>
        /// Sets object data in a <see cref="SerializationInfo" /> structure.
        /// </summary>
        /// <param name="info">Serialized information.</param>
        /// <param name="context">Serializing context.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            this.DataVersion = m_dataVersion;

            base.GetObjectData(info, context);

            info.AddValue("lineProps", m_lineProps);
            info.AddValue("fillProps", m_fillProps);
        }

        #endregion methods

        #region private methods

        private void copyValues(RoofPanelRepresentationProperties rdst)
        {
            // Values are copied into the destination's existing objects instead of replacing them,
            // which is required because those fields are readonly.
            m_lineProps.CopyValuesTo(rdst.m_lineProps);
            m_fillProps.CopyValuesTo(rdst.m_fillProps);
        }

        #endregion private methods

        #region properties

        /// <summary>
        /// Gets the line properties.
        /// </summary>
        /// <value>The line properties.</value>
        public LineProperties LineProps
        {
            get
            {
                return m_lineProps;
            }
        }

        /// <summary>
        /// Gets the fill properties.
        /// </summary>
        /// <value>The fill properties.</value>
        public HatchFillProperties FillProps
        {
            get
            {
                return m_fillProps;
            }
        }

        #endregion properties
    }
}
