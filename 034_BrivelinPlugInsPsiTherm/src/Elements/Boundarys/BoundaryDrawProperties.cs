/*
 * Holds the two lettering settings of a boundary, whether each section shows its heat flow and the
 * text height, and carries them through copying, serialization and the stored dialog defaults. The
 * copy constructor and CopyValuesTo both go through CopyValuesLocalFrom, so a new setting has to
 * be added there as well as in GetObjectData, the deserialization constructor and both defaults
 * methods. The serialization names and the configuration keys are matched pair by pair between
 * writing and reading.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Brivelin.PlugIns.PsiTherm.Utils;

namespace Brivelin.PlugIns.PsiTherm.Elements.Boundarys
{
    /// <summary>
    /// How the sections of a boundary are lettered: the section number alone, or with the
    /// heat flow of the section (customized lettering), and the text height.
    /// </summary>
    [Serializable]
    public class BoundaryDrawProperties : CyDialogData, ICyDialogDefaultsProvider
    {
        private bool withCustomizeLettering = false;
        /// <summary>
        /// The default of 0.0025 m gives lettering 2.5 mm high.
        /// </summary>
        private double textHeight = 0.0025;

        public BoundaryDrawProperties()
        {
        }

        public BoundaryDrawProperties(BoundaryDrawProperties source) : base(source)
        {
            CopyValuesLocalFrom(source);
        }

        protected BoundaryDrawProperties(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // These names must stay equal to those written in GetObjectData, as the values are
            // read back by name.
            withCustomizeLettering = info.GetBoolean("withCustomizeLettering");
            textHeight = info.GetDouble("textHeight");
        }

        /// <summary>
        /// true: each section shows its heat flow beside its number
        /// </summary>
        public bool WithCustomizeLettering
        {
            get { return withCustomizeLettering; }
            set { withCustomizeLettering = value; }
        }

        /// <summary>
        /// Height of the lettering [m].
        /// </summary>
        public double TextHeight
        {
            get { return textHeight; }
            set { textHeight = value; }
        }

        /// <summary>
        /// copy the values of this class only
        /// </summary>
        public void CopyValuesLocalFrom(BoundaryDrawProperties source)
        {
            withCustomizeLettering = source.withCustomizeLettering;
            textHeight = source.textHeight;
        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            // A destination of another dialog data type is left unchanged without an error.
            BoundaryDrawProperties target = destination as BoundaryDrawProperties;
            // Copying onto itself is skipped, as it would change nothing.
            if (target != null && target != this)
            {
                target.CopyValuesLocalFrom(this);
            }
        }

        public override object Clone()
        {
            return new BoundaryDrawProperties(this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The base values are written first, so the base class's stored data is kept beside
            // these two fields.
            base.GetObjectData(info, context);
            info.AddValue("withCustomizeLettering", withCustomizeLettering);
            info.AddValue("textHeight", textHeight);
        }

        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            // Without a configuration category nothing is read, the current values stay and false
            // tells the caller so.
            if (category == null)
                return false;
            PsiThermUtils.GetConfigValueBool(category, "lettering.withCustomizeLettering", ref withCustomizeLettering);
            PsiThermUtils.GetConfigValueDouble(category, "lettering.textHeight", ref textHeight);
            return true;
        }

        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            // Without a category nothing is written and false is returned.
            if (category == null)
                return false;
            PsiThermUtils.SetConfigValueBool(category, "lettering.withCustomizeLettering", withCustomizeLettering);
            PsiThermUtils.SetConfigValueDouble(category, "lettering.textHeight", textHeight);
            return true;
        }
    }
}
