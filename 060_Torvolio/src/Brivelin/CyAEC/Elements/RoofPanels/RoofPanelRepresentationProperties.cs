/*
 * Holds how a roof panel is drawn: one set of line properties and one hatch fill, both created
 * once and never replaced. The copy constructor builds new instances from the source's, and
 * CopyValuesTo copies values into the destination's existing ones. The serialization constructor
 * accepts either a plain FillProperties, which it wraps, or a stored HatchFillProperties. Dialog
 * defaults are passed on to the line and fill objects against one config category.
 */
namespace Brivelin.CyAEC.Elements.RoofPanels
{
    using System;
    using System.Runtime.Serialization;

    using Brivelin.CyCore;
    using Brivelin.CyCore.Hatchures;
    using Brivelin.CyGUI.Base;
    using Brivelin.CyGUI.Drawing;
    using Brivelin.PrilaZo;
    using Brivelin.PrilaZo.Attributes;
    using Brivelin.PrilaZo.Configuration;

    #region RoofPanelRepresentationProps

    [Serializable]
    [ClassVersion(10)]
    public class RoofPanelRepresentationProperties : BaseProperties, ICyDialogDefaultsProvider, ICyDialogPageProvider
    {
        #region fields

        /// <summary>
        /// Readonly: callers reach them through LineProps and FillProps and change their contents,
        /// not the instances.
        /// </summary>
        readonly LineProperties lineProps;
        readonly HatchFillProperties fillProps;

        /// <summary>
        /// Set as DataVersion both on construction and before every write.
        /// </summary>
        const int CLASS_VERSION = 10;

        #endregion

        #region construction

        public RoofPanelRepresentationProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            DataVersion = CLASS_VERSION;

            lineProps = new LineProperties();
            fillProps = new HatchFillProperties();
        }

        //
        // Copy constructor
        //
        public RoofPanelRepresentationProperties(RoofPanelRepresentationProperties source)
            : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException(nameof(source));

            // Separate instances built from the source's, not the source's own objects.
            lineProps = new LineProperties(source.lineProps);
            fillProps = new HatchFillProperties(source.fillProps);
        }

        #endregion

        #region serialization
        protected RoofPanelRepresentationProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // A missing key throws here, since no try guards this constructor.
            lineProps = (LineProperties) info.GetValue("lineProps", typeof(LineProperties));

            // Streams up to version 10 stored a plain FillProperties, which is wrapped in a hatch
            // fill here. This class's own writes are stamped 10 but hold a hatch fill, which is
            // used as it is.
            object fillValue = info.GetValue("fillProps", typeof(object));
            if (DataVersion > 10 || fillValue is HatchFillProperties)
                fillProps = (HatchFillProperties) fillValue;
            else
            {
                // The cast throws if a non-null stored value is neither a hatch fill nor a
                // FillProperties.
                fillProps = new HatchFillProperties((FillProperties) fillValue);
            }
        }
        #endregion

        #region ICyDialogData

        /// <summary>
        /// Does not call the base CopyValuesTo; only the line and fill values reach the
        /// destination.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException(nameof(destination));
            if (destination == this)
                return;

            RoofPanelRepresentationProperties clone = destination as RoofPanelRepresentationProperties;
            if (clone == null)
                throw new BaseArgumentException("Parameter has not type 'RoofPanelRepresentationProperties'.",
                    nameof(destination));

            CopyTo(clone);
        }

        #endregion

        #region ICyDialogDefaultsProvider
        /// <summary>
        /// Both parts read from the one category in the event args. Without a category it returns
        /// false and leaves both as they are.
        /// </summary>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            if (eventArgs.ConfigCategory == null)
                return false;

            lineProps.ReadDefaults(eventArgs);
            ((FillProperties) fillProps).ReadDefaults(eventArgs);

            return true;
        }

        /// <summary>
        /// Lets each part write its keys, then persists once and returns that result.
        /// </summary>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
                return false;

            lineProps.WriteDefaults(eventArgs);
            ((FillProperties) fillProps).WriteDefaults(eventArgs);

            return category.Configuration.PersistChanges();
        }

        #endregion

        #region ICyDialogPageProvider implementation
        /// <summary>
        /// Raises the adding page event and then the added one, and returns true in every case.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

            // Fire all events
            FireAddingDialogPages(eventArgs);
            FireAddedDialogPages(eventArgs);

            return true;
        }
        #endregion

        #region ICloneable Member

        /// <summary>
        /// Returns a copy through the copy constructor, with its own line and fill instances.
        /// </summary>
        public override Object Clone()
        {
            return new RoofPanelRepresentationProperties(this);
        }
        #endregion

        #region ISerializable
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            DataVersion = CLASS_VERSION;

            base.GetObjectData(info, context);
            info.AddValue("lineProps", lineProps);
            // Writes the hatch fill object itself under "fillProps". On read, it is recognised by
            // its type.
            info.AddValue("fillProps", fillProps);
        }

        #endregion

        #region properties

        public LineProperties LineProps
        {
            get { return lineProps; }
        }

        public HatchFillProperties FillProps
        {
            get { return fillProps; }
        }

        #endregion

        #region helpers

        /// <summary>
        /// Copies values into the destination's existing line and fill objects, since its readonly
        /// fields cannot be replaced.
        /// </summary>
        void CopyTo(RoofPanelRepresentationProperties destination)
        {
            lineProps.CopyValuesTo(destination.lineProps);
            fillProps.CopyValuesTo(destination.fillProps);
        }

        #endregion
    }
    #endregion
}
