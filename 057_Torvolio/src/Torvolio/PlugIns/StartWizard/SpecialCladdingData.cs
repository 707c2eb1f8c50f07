using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.StartWizard
{
    /// <summary>
    /// Wizard data for special roof cladding: ledge dimensions per cladding type, truss sizes, beam
    /// division and a default crease copied from the base roof shape.
    /// </summary>
    public class SpecialCladdingData : CyDialogData, ICyWizardPageProvider, ICyDialogDefaultsProvider
    {
        private RoofCladdingType m_RoofCladdingType;     /// The Rooftype of which, the special cladding height and width are to be defined here
        private double m_Height;      /// Height of special cladding
        private double m_UpperWidth;  /// UpperWidth of special cladding
        private double m_LowerWidth;  /// LowerWidth of special cladding
        private double m_SegWidth;    /// Segment width of special cladding
        private int m_SegCount;    /// Segment count of special cladding
        private double m_TrussWidth;  /// TrussWidth of special cladding
        private double m_TrussHeight; /// Truss height of special cladding
        private double m_TrussE; /// Truss E of special cladding
        private double m_TrussE1; /// Truss E1 of special cladding
        private BeamDivideProperties m_BeamProps; /// BeamDivideProperties of special cladding
        private string m_Material; /// Material of special cladding
        private Crease m_DefaultCrease; /// Default Crease of special cladding

        /// <summary>
        /// Copy constructor; beam properties and default crease are created before Copy because
        /// Copy writes values into them rather than replacing them.
        /// </summary>
        internal SpecialCladdingData(SpecialCladdingData source)
        {
            m_BeamProps = new BeamDivideProperties(eDivideType.NumberFormula, typeof(BaseBeamArea), 0);
            // The direct cast throws if the base properties found are not a RoofShapeProperties.
            FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties def = (FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties)Application.BaseProps.FindBaseProperties(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape), 0);
            FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties shape = new FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties(def);
            m_DefaultCrease = shape.DefaultCrease as Crease;
            Copy(source, this);
        }

        /// <summary>
        /// Defaults come from the base roof shape, but the ledge values are taken from its
        /// trapezoid cladding while the cladding type stays None.
        /// </summary>
        public SpecialCladdingData()
        {
            m_RoofCladdingType = RoofCladdingType.None;
            FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties def = (FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties)Application.BaseProps.FindBaseProperties(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape), 0);
            FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties shape = new FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties(def);
            m_BeamProps = new BeamDivideProperties(eDivideType.NumberFormula, typeof(BaseBeamArea), 0);
            // The flag value 64 is passed as a raw ComponentManuelFlags value.
            m_BeamProps.SetManuelFlag((ComponentManuelFlags)64);
            m_TrussE = def.TrussE;
            m_TrussE1 = def.TrussE1;
            m_TrussWidth = def.TrussWith;
            m_TrussHeight = def.TrussHeight;
            // default crease for box rafters in truss
            m_DefaultCrease = shape.DefaultCrease as Crease;
            // create the default height and width
            if (m_DefaultCrease != null)
            {
                TrapezProfileData trapeze = DefaultCrease.TrapezCladding;
                m_UpperWidth = trapeze.LedgeWidthTop;
                m_Height = trapeze.LedgeHeight;
                m_SegWidth = trapeze.SegmentWidth;
                // Segment count starts at one here, unlike the crease's own count used when the
                // type is set to Trapez.
                m_SegCount = 1;
                m_DefaultCrease.HallPurlins.TypVarValue = 1;
            }
        }

        /// <summary>
        /// Assigns the values of this <see cref="SpecialCladdingData"/> instance to another instance
        /// </summary>
        /// <param name="destination"><see cref="SpecialCladdingData"/> instance to assign values to</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            SpecialCladdingData data = destination as SpecialCladdingData;
            if (data == null)
                return;
            Copy(this, data);
        }

        ///<summary>
        /// Clone method for Class <see cref="SpecialCladdingData"/>
        /// </summary>
        /// <returns>Newly create instance of <see cref="SpecialCladdingData"/></returns>
        public override object Clone()
        {
            return new SpecialCladdingData(this);
        }

        /// <summary>
        /// Wizard Page interface implementation, has to be empty since being part of <see cref="RoofSectionWizard"/>
        /// Method to provide additional project setup wizard pages
        /// </summary>
        /// <param name="args">Class for wizard dialog manipulation</param>
        /// <returns>Flag for successful addition</returns>
        public bool AddWizardPages(CyWizardPageArgs args)
        {
            return false;
        }

        /// <summary>
        /// Height property
        /// </summary>
        internal double Height
        {
            get { return m_Height; }
            set { m_Height = value; }
        }

        /// <summary>
        /// UpperWidth property
        /// </summary>
        internal double UpperWidth
        {
            get { return m_UpperWidth; }
            set { m_UpperWidth = value; }
        }

        /// <summary>
        /// LowerWidth property
        /// </summary>
        internal double LowerWidth
        {
            get { return m_LowerWidth; }
            set { m_LowerWidth = value; }
        }

        /// <summary>
        /// SegmentWidth property
        /// </summary>
        internal double SegmentWidth
        {
            get { return m_SegWidth; }
            set { m_SegWidth = value; }
        }

        /// <summary>
        /// RoofCladdingType property
        /// </summary>
        internal RoofCladdingType RoofCladdingType
        {
            get { return m_RoofCladdingType; }
            // Setting a type reloads that type's sizes from the base roof shape, overwriting
            // edited values; None keeps the current values.
            set
            {
                m_RoofCladdingType = value;
                if (m_RoofCladdingType == RoofCladdingType.None)
                    return;

                FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties def = Application.BaseProps.FindBaseProperties(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape), 0) as FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties;
                // A missing base shape falls back to fresh shape properties so a crease can still
                // be read.
                if (def == null)
                    def = new FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties();
                FenviVan.MelvaTix.IxreTia.Crease crease = def.DefaultCrease as FenviVan.MelvaTix.IxreTia.Crease;

                if (crease != null)
                {
                    if (m_RoofCladdingType == RoofCladdingType.Trapez)
                    {
                        m_UpperWidth = crease.TrapezCladding.LedgeWidthTop;
                        m_Height = crease.TrapezCladding.LedgeHeight;
                        m_SegWidth = crease.TrapezCladding.SegmentWidth;
                        // The lower width is the upper width plus both sloped flanks; a 0.2 top
                        // with 0.06 slopes gives 0.32.
                        m_LowerWidth = m_UpperWidth + (2 * crease.TrapezCladding.LedgeWidthSlope);
                        m_SegCount = crease.TrapezCladding.CntSegments;
                    }
                    // Standing seam sets only height and segment width; widths and segment count
                    // keep earlier values.
                    if (m_RoofCladdingType == RoofCladdingType.StandingSeam)
                    {
                        m_Height = crease.StandingSeamCladding.LedgeHeight;
                        m_SegWidth = crease.StandingSeamCladding.SegmentWidth;
                    }
                    if (m_RoofCladdingType == RoofCladdingType.Corrugated)
                    {
                        m_Height = crease.CorrugatedSheetCladding.LedgeHeight;
                        m_SegWidth = crease.CorrugatedSheetCladding.LedgeWidth;
                        m_SegCount = crease.CorrugatedSheetCladding.CntSegments;
                    }
                }
            }
        }

        /// <summary>
        /// TrussE property
        /// </summary>
        internal double TrussE
        {
            get { return m_TrussE; }
            set { m_TrussE = value; }
        }

        /// <summary>
        /// TrussE1 property
        /// </summary>
        internal double TrussE1
        {
            get { return m_TrussE1; }
            set { m_TrussE1 = value; }
        }

        /// <summary>
        /// TrussHeight property
        /// </summary>
        internal double TrussHeight
        {
            get { return m_TrussHeight; }
            set { m_TrussHeight = value; }
        }

        /// <summary>
        /// TrussWidth property
        /// </summary>
        internal double TrussWidth
        {
            get { return m_TrussWidth; }
            set { m_TrussWidth = value; }
        }

        /// <summary>
        /// Segment count property
        /// </summary>
        internal int SegCount
        {
            get { return m_SegCount; }
            set { m_SegCount = value; }
        }

        /// <summary>
        /// Beam properties for trusses
        /// </summary>
        internal BeamDivideProperties BeamProps
        {
            get { return m_BeamProps; }
            set { m_BeamProps = value; }
        }

        /// <summary>
        /// Material of truss
        /// </summary>
        internal string Material
        {
            get { return m_Material; }
            set { m_Material = value; }
        }
        /// <summary>
        /// Default creases for truss
        /// </summary>
        internal FenviVan.MelvaTix.IxreTia.Crease DefaultCrease
        {
            get { return m_DefaultCrease; }
        }

        /// <summary>
        /// Every field except the crease and beam properties is assigned directly; those two are
        /// copied into the destination's existing objects, so both must be non-null.
        /// </summary>
        private static void Copy(SpecialCladdingData source, SpecialCladdingData destination)
        {
            destination.m_RoofCladdingType = source.m_RoofCladdingType;
            destination.m_Height = source.m_Height;
            destination.m_UpperWidth = source.m_UpperWidth;
            destination.m_LowerWidth = source.m_LowerWidth;
            destination.m_SegWidth = source.m_SegWidth;
            destination.m_SegCount = source.m_SegCount;
            destination.m_TrussHeight = source.m_TrussHeight;
            destination.m_TrussWidth = source.m_TrussWidth;
            destination.m_TrussE = source.m_TrussE;
            destination.m_TrussE1 = source.m_TrussE1;
            destination.m_DefaultCrease.CopyValuesFrom(source.m_DefaultCrease);
            destination.m_BeamProps.CopyValuesFrom(source.m_BeamProps);
            destination.m_Material = source.m_Material;
        }

        ///<summary>
        /// Read default values for plugin from plugin.xml.
        ///</summary>
        /// <param name="eventArgs">Arguments for default reading</param>
        /// <returns>True, if reading succeeded</returns>  
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            //Read values from plugin.xml    
            CyConfigCategory category = eventArgs.ConfigCategory;
            // Defaults are in metres: 120 mm height, 200 mm upper width, 400 mm segment width; the
            // lower width defaults to 80 mm only for trapezoid cladding.
            if (category != null)
            {
                m_SegCount = category.GetValue<int>("SegCount", 4);
                // The cladding type is read before LowerWidth because its default depends on the
                // type just read.
                m_RoofCladdingType = category.GetValue<RoofCladdingType>("RoofCladdingType", RoofCladdingType.None);
                m_Height = category.GetValue<double>("Height", 120 * 0.001);
                m_UpperWidth = category.GetValue<double>("Width", 200 * 0.001);
                m_LowerWidth = category.GetValue<double>("LowerWidth", m_RoofCladdingType == RoofCladdingType.Trapez ? 80 * 0.001 : 0.0);
                m_SegWidth = category.GetValue<double>("SegWidth", 400 * 0.001);
            }
            // A missing category leaves all current values and reports failure.
            return category != null;
        }

        ///<summary>
        /// Write default values for plugin to plugin.xml.
        ///</summary>
        /// <param name="eventArgs">Arguments for default writing</param>
        /// <returns>True, if writing succeeded</returns>  
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            //Write values into plugin.xml    
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
                return false;
            // Only the cladding sizes, type and segment count are stored; truss values, material
            // and crease are not written.
            category.SetValue("Height", (m_Height));
            category.SetValue("Width", (m_UpperWidth));
            category.SetValue("LowerWidth", (m_LowerWidth));
            category.SetValue("RoofCladdingType", (m_RoofCladdingType));
            category.SetValue("SegCount", (m_SegCount));
            category.SetValue("SegWidth", (m_SegWidth));

            // The result reflects whether the configuration could be persisted, not just whether
            // values were set.
            return category.Configuration.PersistChanges();
        }
    }
}
