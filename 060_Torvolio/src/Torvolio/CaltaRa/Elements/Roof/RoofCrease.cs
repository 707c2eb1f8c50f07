/*
 * Holds the parameters of one crease of a roof section (height, pitch in radians, overhang, and
 * timber sizes for rafter, collar beam and purlins) and turns them into a geometry crease through
 * CreateCyRoofCrease. Once a geometry crease is set as CreaseReference, its matrix (cached by
 * GetMatrix) and its surfaces drive the roof window code, which cuts rectangular holes, widens
 * them by the reveals and pulls their sides out to the neighbouring rafters. Dialog defaults are
 * read from and written to a "CreaseProperties" config category. State persists through
 * ISerializable, with window links kept as GUIDs and resolved later in OnReconstructReferences.
 * Copies go through CopyValues followed by UpdateParentReferences, so the rafter and purlins a
 * crease holds report that crease as their parent.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.Serialization;


namespace Torvolio.CaltaRa.Elements.Roof
{
    /// <summary>
    /// The SerializationInfo constructor and GetObjectData must use identical key strings; overhang
    /// travels under "projection" and the fixed width under "fixWith".
    /// </summary>
    [Serializable]
    public class RoofCrease : ICloneable, ISerializable, ICyDialogDefaultsProvider, IRoofCreaseInterface
    {
        /// <summary>
        /// Selects the geometry crease class built by CreateCyRoofCrease; it is also compared in
        /// Equals and is the only input of GetHashCode.
        /// </summary>
        private eCreaseTyp typ;

        /// <summary>
        /// EavesHeight derives the eaves level from this as height minus overhang times tan(pitch),
        /// and SetHeight inverts that relation.
        /// </summary>
        private double height;

        /// <summary>
        /// Kept in radians; the first constructor sets it through DegreesToRadians and ToString
        /// converts it back to degrees.
        /// </summary>
        private double pitch;
        /// <summary>
        /// Acts as a horizontal run: its vertical drop, used by EavesHeight and SetHeight, is
        /// overhang times tan(pitch).
        /// </summary>
        private double overhang;

        /// <summary>
        /// Passed to the geometry crease only when greater than 0.0001, so zero leaves the width to
        /// the geometry object.
        /// </summary>
        private double fixWidth;

        /// <summary>
        /// ReadDefaults falls back to eLapJoint when the option is missing, while a stream without
        /// the entry falls back to eVertial.
        /// </summary>
        private eRafterRidgeType rafterRidgeType;

        /// <summary>
        /// Geometry crease bound to this data object; GetMatrix and the parameterless GetSurfaces
        /// read from it and give null or an empty list while it is null.
        /// </summary>
        private CyRoofCreaseBase creaseReference;

        /// <summary>
        /// Owning section; the ridge cut projection, inferior purlin sizes and ridge purlin state
        /// are read and written on the section itself, so changes reach every crease that shares
        /// it.
        /// </summary>
        private RoofSection parentSection;

        private RayXYZArray rafterAxisField;

        /// <summary>
        /// Filled from roofWindowList in GetObjectData and resolved back to window objects in
        /// OnReconstructReferences.
        /// </summary>
        private GuidCollList roofWindowGuids;

        /// <summary>
        /// Windows whose ParentRoofCrease is this crease; created lazily and may be null, which the
        /// hole methods treat as having no windows.
        /// </summary>
        private BaseOpeningList roofWindowList;
        /// <summary>
        /// Cached object-to-world matrix, filled by GetMatrix and cleared by ResetMatrix and
        /// CreateCyRoofCrease.
        /// </summary>
        private Matrix34 matrix;
        /// <summary>
        /// Null until the first PlaceRoofPanel call; neither copied nor serialized.
        /// </summary>
        private List<BaseRoofPanel> roofPanels;

        /// <summary>
        /// Neither copied by CopyValues nor serialized, so a clone or a loaded crease starts at
        /// this initializer value.
        /// </summary>
        private double floorHeightPreset = 0.1;

        private double constructionThickness = 0.26;

        /// <summary>
        /// Index 0 is treated as the centre purlin throughout; CentrePurlinHeightBE, the wood
        /// dimension methods and the defaults methods add one when the collection is empty before
        /// touching it.
        /// </summary>
        private TemplatePurlinCollection purlins = new TemplatePurlinCollection();

        /// <summary>
        /// Collar beam cross-section, exposed through GetWoodDimension and SetWoodDimension.
        /// </summary>
        private double collarBeamWidth = 0.08;
        private double collarBeamHeight = 0.16;
        /// <summary>
        /// Its sum with collarBeamHeight becomes the support height when a defaults method has to
        /// create a centre purlin, e.g. 0.16 + 2.9 = 3.06.
        /// </summary>
        private double collarBeamHeightBE = 2.9;

        /// <summary>
        /// Read by IsComponentUsed and set by SetComponentUsed; the centre purlin also needs at
        /// least one entry in purlins to count as used.
        /// </summary>
        private bool withCentrePurlin = true;
        private bool withCollarBeam = true;
        private bool withRafter = true;

        private eCollarBeamPos collarBeamOpt = eCollarBeamPos.Central;

        /// <summary>
        /// Not assigned by CopyValues, so a copy made with the copy constructor keeps this
        /// initializer value.
        /// </summary>
        private double roofCladdingThickness = 0.1;

        /// <summary>
        /// Its Parent must point back to the owning crease; the first two constructors and
        /// UpdateParentReferences assign it after the instance is replaced.
        /// </summary>
        private RafterProperties rafter = new RafterProperties();

        /// <summary>
        /// CopyValues gives the destination a new PrincipalCorniceProperties built from the
        /// source's cornice.
        /// </summary>
        private PrincipalCorniceProperties cornice = new PrincipalCorniceProperties();

        #region Constructor

        /// <summary>
        /// Starts with zero height, a 45° pitch and 0.5 overhang, and seeds the purlin collection
        /// with a default centre purlin.
        /// </summary>
        public RoofCrease(RoofSection parentSection)
        {
            this.height = 0;
            this.pitch = Util.DegreesToRadians(45);
            this.overhang = 0.5;
            this.constructionThickness = 0.26;
            // Without a section the crease creates its own on a unit line along x, empties that
            // section's crease list and then registers itself as its only crease; a given section
            // is only stored and does not get this crease added.
            if (parentSection == null)
            {
                this.parentSection = new RoofSection(new Line3(0, 0, 0, 1, 0, 0));
                this.parentSection.RoofCreases.Clear();
            }
            else
            {
                this.parentSection = parentSection;
            }
            if (parentSection == null)
            {
                this.parentSection.RoofCreases.Add(this);
            }
            // Binds the rafter settings created by the field initializer to this crease.
            this.rafter.Parent = this;
            // GetDefaultCentrePurlin may take the first purlin of the registered roof style's
            // default crease, so a fresh crease can inherit that purlin.
            this.purlins.Add(GetDefaultCentrePurlin());
        }

        /// <summary>
        /// Field initializers run first, then CopyValuesFrom replaces rafter, purlins and cornice
        /// with values taken from the source and reparents them; fields that CopyValues does not
        /// assign keep their initializer values.
        /// </summary>
        public RoofCrease(RoofCrease source)
        {
            CopyValuesFrom(source);
            //この行は、複製した値をコピーした後に実行しなければならない
            this.rafter.Parent = this;
        }

        #endregion Constructor

        #region ISerializable Members

        /// <summary>
        /// Restores the state written by GetObjectData. Parent section, crease reference, cached
        /// matrix and window list are not in the stream and stay null until set; window links are
        /// resolved later from the stored GUIDs by OnReconstructReferences.
        /// </summary>
        public RoofCrease(SerializationInfo info, StreamingContext context)
        {
            this.typ = (eCreaseTyp)info.GetValue("typ", typeof(eCreaseTyp));
            this.height = (double)info.GetValue("height", typeof(double));
            this.pitch = (double)info.GetValue("pitch", typeof(double));
            this.overhang = (double)info.GetValue("projection", typeof(double));
            this.constructionThickness = (double)info.GetValue("constructionThickness", typeof(double));
            this.fixWidth = (double)info.GetValue("fixWith", typeof(double));
            this.rafter = (RafterProperties)info.GetValue("rafter", typeof(RafterProperties));
            this.collarBeamWidth = (double)info.GetValue("collarBeamWidth", typeof(double));
            this.collarBeamHeight = (double)info.GetValue("collarBeamHeight", typeof(double));
            this.collarBeamHeightBE = (double)info.GetValue("collarBeamHeightBE", typeof(double));
            this.purlins = (TemplatePurlinCollection)info.GetValue("purlins", typeof(TemplatePurlinCollection));
            this.withCentrePurlin = (bool)info.GetValue("withCentrePurlin", typeof(bool));
            this.withCollarBeam = (bool)info.GetValue("withCollarBeam", typeof(bool));
            // SerializationInfo.GetValue throws when a key is absent, so each guarded read
            // supplies a default for a stream written without that entry.
            try
            {
                withRafter = (bool)info.GetValue("withRafter", typeof(bool));
            }
            catch
            {
                withRafter = true;
            }

            this.collarBeamOpt = (eCollarBeamPos)info.GetValue("collarBeamOpt", typeof(eCollarBeamPos));
            this.roofWindowGuids = (GuidCollList)info.GetValue("RoofWindows", typeof(GuidCollList));
            try
            {
                cornice = (PrincipalCorniceProperties)info.GetValue("cornice", typeof(PrincipalCorniceProperties));
            }
            catch
            {
                cornice = new PrincipalCorniceProperties();
            }
            try
            {
                this.rafterRidgeType = ((eRafterRidgeType)info.GetValue("rafterRidgeType", typeof(eRafterRidgeType)));
            }
            catch
            {
                this.rafterRidgeType = eRafterRidgeType.eVertial;
            }
            try
            {
                this.roofCladdingThickness = (double)info.GetValue("roofCladdingThickness", typeof(double));
            }
            catch
            {
                roofCladdingThickness = 0.08;
            }
        }

        #endregion ISerializable Members

        #region ICloneable Members

        /// <summary>
        /// Goes through the copy constructor, so the clone shares the source's parent section but
        /// holds its own rafter, purlin collection and cornice objects.
        /// </summary>
        public virtual object Clone()
        {
            return new RoofCrease(this);
        }

        #endregion ICloneable Members

        #region ICyDialogDefaultsProvider Members

        /// <summary>
        /// Voreinstellungen aus den Settings laden.
        /// </summary>
        /// <param name="eventArgs">Dialog-Steuerung.</param>
        /// <returns>Ob eine Konfigurationskategorie vorhanden war.</returns>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Returns false only when no config category is passed; a category without a
            // "CreaseProperties" subcategory returns true and leaves every field unchanged.
            CyConfigCategory cyconfigcategory = eventArgs.ConfigCategory;
            bool result = true;
            if (cyconfigcategory != null)
            {
                CyConfigCategory cyConfigCategory = cyconfigcategory.FindCategory("CreaseProperties");
                if (cyConfigCategory != null)
                {
                    // Each option follows one pattern: a present, non-null value is unboxed into
                    // the field, otherwise a hard-coded default is written, so a partial config
                    // resets missing values rather than keeping the current ones.
                    CyConfigOption cyConfigOption = cyConfigCategory.Options["typ"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.typ = (eCreaseTyp)cyConfigOption.Value;
                    }
                    else
                    {
                        this.typ = eCreaseTyp.Linear;
                    }

                    cyConfigOption = cyConfigCategory.Options["height"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.height = (double)cyConfigOption.Value;
                    }
                    else
                    {
                        this.height = 0.5;
                    }

                    cyConfigOption = cyConfigCategory.Options["pitch"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.pitch = (double)cyConfigOption.Value;
                    }
                    else
                    {
                        this.pitch = 0.7853981633974483;
                    }

                    cyConfigOption = cyConfigCategory.Options["projection"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.overhang = (double)cyConfigOption.Value;
                    }
                    else
                    {
                        this.overhang = 0.2;
                    }

                    cyConfigOption = cyConfigCategory.Options["constructionThickness"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.constructionThickness = (double)cyConfigOption.Value;
                    }
                    else
                    {
                        this.constructionThickness = 0.26;
                    }

                    cyConfigOption = cyConfigCategory.Options["fixWidth"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.fixWidth = (double)cyConfigOption.Value;
                    }
                    else
                    {
                        this.fixWidth = 0;
                    }

                    // Rafter defaults are loaded before the purlin step below, which uses
                    // rafter.Height when it must create a centre purlin.
                    this.rafter.ReadDefaults(eventArgs);

                    cyConfigOption = cyConfigCategory.Options["collarBeamWidth"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.collarBeamWidth = ((double)cyConfigOption.Value);
                    }
                    else
                    {
                        this.collarBeamWidth = 0.08;
                    }

                    cyConfigOption = cyConfigCategory.Options["collarBeamHeight"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.collarBeamHeight = ((double)cyConfigOption.Value);
                    }
                    else
                    {
                        this.collarBeamHeight = 0.16;
                    }

                    cyConfigOption = cyConfigCategory.Options["collarBeamHeightBE"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.collarBeamHeightBE = ((double)cyConfigOption.Value);
                    }
                    else
                    {
                        this.collarBeamHeightBE = 2.9;
                    }

                    cyConfigOption = cyConfigCategory.Options["withCentrePurlin"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.withCentrePurlin = ((bool)cyConfigOption.Value);
                    }
                    else
                    {
                        this.withCentrePurlin = true;
                    }

                    // The collar beam heights are already loaded here; a missing centre purlin is
                    // created from their sum and from the rafter height minus 0.02, e.g. a rafter
                    // height of 0.2 gives 0.18.
                    if (this.Purlins.Count < 1)
                    {
                        this.Purlins.Add(new TemplatePurlin(this, ResourceHelper.GetString("strCentrePurlin"), this.collarBeamHeight + this.collarBeamHeightBE, this.rafter.Height - 0.02, -1));
                    }
                    if (this.Purlins.Count > 0)
                    {
                        // The first purlin gets the category name "CentrePurlin" before reading
                        // its own defaults, which ties it to that config entry.
                        this.Purlins[0].CatName = "CentrePurlin";
                        this.Purlins[0].ReadDefaults(eventArgs);
                    }

                    cyConfigOption = cyConfigCategory.Options["withCollarBeam"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.withCollarBeam = ((bool)cyConfigOption.Value);
                    }
                    else
                    {
                        this.withCollarBeam = true;
                    }

                    cyConfigOption = cyConfigCategory.Options["withRafter"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.withRafter = ((bool)cyConfigOption.Value);
                    }
                    else
                    {
                        this.withRafter = true;
                    }

                    cyConfigOption = cyConfigCategory.Options["collarBeamOpt"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.collarBeamOpt = ((eCollarBeamPos)cyConfigOption.Value);
                    }
                    else
                    {
                        this.collarBeamOpt = eCollarBeamPos.Central;
                    }

                    cyConfigOption = cyConfigCategory.Options["rafterRidgeType"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.rafterRidgeType = ((eRafterRidgeType)cyConfigOption.Value);
                    }
                    else
                    {
                        this.rafterRidgeType = eRafterRidgeType.eLapJoint;
                    }

                    // Unlike the other options there is no else branch, so a missing cladding
                    // thickness keeps the current value.
                    cyConfigOption = cyConfigCategory.Options["roofCladdingThickness"];
                    if (cyConfigOption != null && cyConfigOption.Value != null)
                    {
                        this.roofCladdingThickness = ((double)cyConfigOption.Value);
                    }

                    cornice.ReadDefaults(eventArgs);
                }
            }
            else
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Voreinstellungen beim Beenden in Settingsdatei ablegen.
        /// </summary>
        /// <param name="eventArgs">Dialog-Steuerung.</param>
        /// <returns>Ist überall gut gegangen.</returns>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Mirrors ReadDefaults with the same option names; the "CreaseProperties" subcategory
            // is created and attached when absent, and false is returned only when there is no
            // root category.
            bool result = true;
            CyConfigCategory cyConfigCategory = eventArgs.ConfigCategory;
            if (cyConfigCategory != null)
            {
                CyConfigCategory cyConfigCategory2 = cyConfigCategory.FindCategory("CreaseProperties");
                if (cyConfigCategory2 == null)
                {
                    cyConfigCategory2 = new CyConfigCategory("CreaseProperties");
                    cyConfigCategory.Categories.Add(cyConfigCategory2);
                }
                // Options are looked up with a second argument of true, and each write is skipped
                // if the lookup still returns null. Enum values are stored as int and cast back in
                // ReadDefaults.
                CyConfigOption cyConfigOption = cyConfigCategory2.Options["typ", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = (int)this.typ;
                }
                cyConfigOption = cyConfigCategory2.Options["height", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.height;
                }
                cyConfigOption = cyConfigCategory2.Options["pitch", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.pitch;
                }
                cyConfigOption = cyConfigCategory2.Options["projection", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.overhang;
                }
                cyConfigOption = cyConfigCategory2.Options["constructionThickness", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.constructionThickness;
                }

                cyConfigOption = cyConfigCategory2.Options["fixWidth", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.fixWidth;
                }

                this.rafter.WriteDefaults(eventArgs);

                cyConfigOption = cyConfigCategory2.Options["collarBeamWidth", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.collarBeamWidth;
                }
                cyConfigOption = cyConfigCategory2.Options["collarBeamHeight", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.collarBeamHeight;
                }
                cyConfigOption = cyConfigCategory2.Options["collarBeamHeightBE", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.collarBeamHeightBE;
                }
                cyConfigOption = cyConfigCategory2.Options["withCentrePurlin", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.withCentrePurlin;
                }

                // Writing defaults can also add a centre purlin to this crease when it has none,
                // as ReadDefaults does.
                if (this.Purlins.Count < 1)
                {
                    this.Purlins.Add(new TemplatePurlin(this, ResourceHelper.GetString("strCentrePurlin"), this.collarBeamHeight + this.collarBeamHeightBE, this.rafter.Height - 0.02, -1));
                }
                if (this.Purlins.Count > 0)
                {
                    this.Purlins[0].CatName = "CentrePurlin";
                    this.Purlins[0].WriteDefaults(eventArgs);
                }

                cyConfigOption = cyConfigCategory2.Options["withCollarBeam", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.withCollarBeam;
                }

                cyConfigOption = cyConfigCategory2.Options["withRafter", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.withRafter;
                }

                cyConfigOption = cyConfigCategory2.Options["collarBeamOpt", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = (int)this.collarBeamOpt;
                }

                cyConfigOption = cyConfigCategory2.Options["rafterRidgeType", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = (int)this.rafterRidgeType;
                }

                // Dachaufbautdicke
                cyConfigOption = cyConfigCategory2.Options["roofCladdingThickness", true];
                if (cyConfigOption != null)
                {
                    cyConfigOption.Value = this.roofCladdingThickness;
                }
                cornice.WriteDefaults(eventArgs);
            }
            else
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Prefers a clone of the first purlin of the registered roof style's default crease,
        /// reparented to this crease. Without such style properties a purlin is built from fixed
        /// numbers and loads its defaults from empty dialog arguments; any exception on the way
        /// yields a purlin with those numbers and no defaults applied.
        /// </summary>
        public TemplatePurlin GetDefaultCentrePurlin()
        {
            try
            {
                RoofStyleProperties roofStyleProperties = (RoofStyleProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseRoof), 0);
                if (roofStyleProperties != null)
                {
                    // The clone's ParentCrease is set to this crease so that it reports this
                    // crease as its parent.
                    TemplatePurlin result = (TemplatePurlin)roofStyleProperties.DefaultCrease.Purlins[0].Clone();
                    result.ParentCrease = this;
                    return result;
                }
                TemplatePurlin defaultPurlin = new TemplatePurlin(this, ResourceHelper.GetString("strCentrePurlin"), 2.9, 0.15, -1)
                {
                    CatName = "CentrePurlin"
                };
                defaultPurlin.ReadDefaults(new CyDialogDefaultsEventArgs());
                return defaultPurlin;
            }
            catch
            {
                return new TemplatePurlin(this, ResourceHelper.GetString("strCentrePurlin"), 2.9, 0.15, -1);
            }
        }

        #endregion ICyDialogDefaultsProvider Members

        /// <summary>
        /// Null until UpdateRoofWindowList finds openings or PlaceRoofWindow adds a window.
        /// </summary>
        public BaseOpeningList RoofWindowList
        {
            get { return roofWindowList; }
        }

        public List<BaseRoofPanel> RoofPanels
        {
            get { return roofPanels; }
        }

        /// <summary>
        /// Gets the axis of the rafter. (In local coordinates.)
        /// </summary>
        /// <value>the axis</value>
        public RayXYZArray RafterAxisField
        {
            get { return this.rafterAxisField; }
            set { this.rafterAxisField = value; }
        }

        /// <summary>
        /// True when the cosine of the pitch lies within 0.0017 of zero, i.e. the pitch is close to
        /// a right angle; EavesHeight checks it before multiplying by tan(pitch), which grows
        /// without bound there.
        /// </summary>
        public bool IsVerge
        {
            get
            {
                try
                {
                    return Util.Abs(Util.Cos(Pitch)) < 0.0017;
                }
                catch
                {
                    return false;
                }
            }
        }

        #region  Properties

        public eCreaseTyp Typ
        {
            get { return this.typ; }
            set { this.typ = value; }
        }

        public double FloorHeightPreset
        {
            get { return this.floorHeightPreset; }
            set { this.floorHeightPreset = value; }
        }

        public eRafterRidgeType RafterRidgeType
        {
            get { return this.rafterRidgeType; }
            set { this.rafterRidgeType = value; }
        }

        /// <summary>
        /// Gets or sets the rafter ridge cut projection.
        /// </summary>
        /// <value>The rafter ridge cut projection.</value>
        public double RafterRidgeCutProjection
        {
            // Stored on the parent section, so all creases of that section share one value.
            get
            {
                return ParentSection.RafterRidgeCutProjection;
            }
            set
            {
                ParentSection.RafterRidgeCutProjection = value;
            }
        }

        public double FixWidth
        {
            get { return this.fixWidth; }
            set { this.fixWidth = value; }
        }

        public double Height
        {
            get { return this.height; }
            set { this.height = value; }
        }

        public double ConstructionThickness
        {
            get { return this.constructionThickness; }
            set { this.constructionThickness = value; }
        }

        public RoofSection ParentSection
        {
            get { return this.parentSection; }
            set { this.parentSection = value; }
        }

        public AECRoofElement ParentRoofElement
        {
            get
            {
                if (this.parentSection != null)
                {
                    return this.parentSection.ParentObject as AECRoofElement;
                }
                return null;
            }
        }

        public BaseRoof ParentRoof
        {
            get
            {
                if (this.parentSection != null)
                {
                    return this.parentSection.ParentObject as BaseRoof;
                }
                return null;
            }
        }

        public double Pitch
        {
            get { return this.pitch; }
            set { this.pitch = value; }
        }

        public virtual double Overhang
        {
            get { return this.overhang; }
            set { this.overhang = value; }
        }

        /// <summary>
        /// Subtracts the overhang's drop from the height; e.g. height 3.0, overhang 0.5 and a 45°
        /// pitch give 3.0 − 0.5·1 = 2.5. For a verge the height is returned unchanged. The setter
        /// ignores its value; SetHeight sets the height from an eaves level.
        /// </summary>
        public virtual double EavesHeight
        {
            get
            {
                if (!IsVerge)
                {
                    return this.height - this.overhang * Util.Tan(this.pitch);
                } else {
                    return this.height;
                }
            }
            set { }
        }

        /// <summary>
        /// Alias that goes through the virtual Overhang, so an override in a derived class applies
        /// to both names.
        /// </summary>
        public double Projection
        {
            get { return Overhang; }
            set { Overhang = value; }
        }

        /// <summary>
        /// Reads the rafter-to-verge distance from the default verge settings of the parent
        /// object's first properties entry; it is 0 when that entry is not RoofStyleBaseProperties
        /// or when any step throws, e.g. without a parent section.
        /// </summary>
        public double VergeOverhang2
        {
            get
            {
                try
                {
                    RoofStyleBaseProperties roofStyleBaseProps = ParentSection.ParentObject.Properties[0] as RoofStyleBaseProperties;
                    if (roofStyleBaseProps != null)
                    {
                        return roofStyleBaseProps.DefaultVergeProps.DistanceRafterVergeLine;
                    }
                    return 0;
                }
                catch
                {
                    return 0;
                }
            }
        }

        /// <summary>
        /// Replacing the rafter through this setter does not set its Parent; UpdateParentReferences
        /// does.
        /// </summary>
        public RafterProperties Rafter
        {
            get { return this.rafter; }
            set { this.rafter = value; }
        }

        /// <summary>
        /// Read-only reference; callers change the collection in place.
        /// </summary>
        public TemplatePurlinCollection Purlins
        {
            get { return this.purlins; }
        }

        /// <summary>
        /// Support height of the centre purlin at index 0. Both accessors first add a default
        /// purlin to an empty collection, so even reading can change it. On an exception the getter
        /// returns 2.9 and the setter only logs.
        /// </summary>
        public double CentrePurlinHeightBE
        {
            get
            {
                try
                {
                    if (this.purlins.Count < 1)
                    {
                        this.purlins.Add(GetDefaultCentrePurlin());
                    }
                    return this.purlins[0].SuppHeight;
                }
                catch
                {
                    return 2.9;
                }
            }
            set
            {
                try
                {
                    if (this.purlins.Count < 1)
                    {
                        this.purlins.Add(GetDefaultCentrePurlin());
                    }
                    this.purlins[0].SuppHeight = value;
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
            }
        }

        public eCollarBeamPos CollarBeamOpt
        {
            get { return this.collarBeamOpt; }
            set { this.collarBeamOpt = value; }
        }

        public double CollarBeamHeightBE
        {
            get { return this.collarBeamHeightBE; }
            set { this.collarBeamHeightBE = value; }
        }

        /// <summary>
        /// Gets or sets the Dachaufbaudicke.
        /// </summary>
        public double RoofCladdingThickness
        {
            get
            {
                return roofCladdingThickness;
            }
            set
            {
                roofCladdingThickness = value;
            }
        }

        public CyRoofCreaseBase CreaseReference
        {
            get { return this.creaseReference; }
            set { this.creaseReference = value; }
        }

        public PrincipalCorniceProperties Cornice
        {
            get { return cornice; }
            set { cornice = value; }
        }

        /// <summary>
        /// Gets or sets the width of the inferior purlin.
        /// </summary>
        public double InferiorPurlinWidth
        {
            // Maps to Size.x of the section's inferior purlin, and the height below to Size.y, so
            // all creases of the section see the same values.
            get
            {
                return parentSection.InferiorPurlin.Size.x;
            }
            set
            {
                parentSection.InferiorPurlin.Size.x = value;
            }
        }

        /// <summary>
        /// Gets or sets the height of the inferior purlin.
        /// </summary>
        public double InferiorPurlinHeight
        {
            get
            {
                return parentSection.InferiorPurlin.Size.y;
            }
            set
            {
                parentSection.InferiorPurlin.Size.y = value;
            }
        }

        #endregion  Properties

        #region Methods

        /// <summary>
        /// Assigns scalars and flags, shares the parent section reference, and stores the results
        /// of Clone for rafter and purlins and a new cornice built from the source's. Fields not
        /// assigned here (crease reference, cached matrix, window and panel lists, axis field,
        /// floor height preset, cladding thickness) keep the destination's values. Both public
        /// callers follow with UpdateParentReferences on the destination.
        /// </summary>
        private static void CopyValues(RoofCrease source, RoofCrease destination)
        {
            if (source == destination)
            {
                return;
            }
            destination.typ = source.typ;
            destination.height = source.height;
            destination.pitch = source.pitch;
            destination.overhang = source.overhang;
            destination.FixWidth = source.FixWidth;
            destination.constructionThickness = source.constructionThickness;
            destination.parentSection = source.parentSection;
            destination.rafter = (RafterProperties)source.rafter.Clone();
            destination.collarBeamWidth = source.collarBeamWidth;
            destination.collarBeamHeight = source.collarBeamHeight;
            destination.collarBeamHeightBE = source.collarBeamHeightBE;
            destination.purlins = source.purlins.Clone() as TemplatePurlinCollection;
            destination.withCentrePurlin = source.withCentrePurlin;
            destination.withCollarBeam = source.withCollarBeam;
            destination.withRafter = source.withRafter;
            destination.collarBeamOpt = source.collarBeamOpt;
            destination.cornice = new PrincipalCorniceProperties(source.cornice);
            destination.rafterRidgeType = source.rafterRidgeType;
        }

        /// <summary>
        /// Drops the cached matrix so that the next GetMatrix call computes it again from the
        /// crease reference.
        /// </summary>
        internal void ResetMatrix(Matrix4 transformation)
        {
            this.matrix = null;
        }

        /// <summary>
        /// Get the obj-to-world matrix of the crease
        /// </summary>
        /// <param name="considerLevelZ">if the z-coordinate of the (crease profile) level should be considered (the z-coordinate of the roof can also be non-zero!)
        /// this being the default.</param>
        /// <returns>the obj-to-world matrix of the crease, or null if an error occurred</returns>
        internal Matrix34 GetCreaseMatrix(bool considerLevelZ)
        {
            // The level translation is applied on top of GetMatrix only on request; any exception
            // is logged and turned into null.
            try
            {
                if (considerLevelZ)
                {
                    return GetMatrix() * Matrix34.Translation(0, 0, GetLevelZ());
                }
                return GetMatrix();
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// Rebuilds the window list from the parent roof element's openings, keeping only roof
        /// windows whose ParentRoofCrease is this exact instance. The list is cleared first, so
        /// when the parent is not an AECRoofElement or has no openings it ends empty or stays null.
        /// </summary>
        internal void UpdateRoofWindowList()
        {
            try
            {
                if (this.roofWindowList != null)
                {
                    this.roofWindowList.Clear();
                }
                AECRoofElement roofElement = ParentSection.ParentObject as AECRoofElement;
                if (roofElement == null)
                {
                    return;
                }
                BaseOpeningList openings = roofElement.Openings;
                if (openings != null && openings.Count > 0)
                {
                    if (this.roofWindowList == null)
                    {
                        // Capacity is sized to all openings, an upper bound on the windows kept.
                        this.roofWindowList = new BaseOpeningList(openings.Count);
                    }
                    foreach (BaseOpening baseOpening in openings)
                    {
                        BaseRoofWindow baseRoofWindow = baseOpening as BaseRoofWindow;
                        if (baseRoofWindow != null && this == baseRoofWindow.ParentRoofCrease)
                        {
                            this.roofWindowList.Add(baseRoofWindow);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Berechnet die Laibungsabstände des Dachfensters an allen vier Seiten.
        /// </summary>
        protected static void GetTrimmerSpaces(BaseRoofWindow win, double height, out double left, out double right, out double top, out double bottom)
        {
            // Outputs start at zero, so if reading the window properties throws, they keep zero or
            // the values of the sides finished so far.
            left = 0.0;
            right = 0.0;
            top = 0.0;
            bottom = 0.0;
            try
            {
                BaseRoofWindowProperties baseRoofWindowProperties = win.RoofWindowProps;
                // Each side's space is height·tan(angle), and a side with reveal type 0 gets angle
                // 0 and space 0. For a height of 0.18 and a 45° pitch, a horizontal top reveal
                // uses π/2 − pitch = 45° and a vertical bottom reveal uses pitch = 45°, each
                // giving 0.18·1 = 0.18.
                for (int side = 0; side < 4; side++)
                {
                    double angle = 0.0;
                    if (baseRoofWindowProperties.RevealTypes[side] != 0)
                    {
                        angle = baseRoofWindowProperties.RevealAngles[side];
                    }
                    // 2: oben, 3: unten
                    if (side == 2)
                    {
                        if (baseRoofWindowProperties.RevealTopHorizontal)
                        {
                            angle = Util.PI_HALF - win.ParentRoofCrease.Pitch;
                        }
                    }
                    else if (side == 3 && baseRoofWindowProperties.RevealBottomVertical)
                    {
                        angle = win.ParentRoofCrease.Pitch;
                    }
                    double space = height * Util.Tan(angle);
                    // The loop index is cast straight to RevealSide, so the enum values of the
                    // four sides must match the indices used for the reveal arrays.
                    switch ((BaseRoofWindowProperties.RevealSide)side)
                    {
                        case BaseRoofWindowProperties.RevealSide.Left:
                            left = space;
                            break;
                        case BaseRoofWindowProperties.RevealSide.Right:
                            right = space;
                            break;
                        case BaseRoofWindowProperties.RevealSide.Top:
                            top = space;
                            break;
                        case BaseRoofWindowProperties.RevealSide.Bottom:
                            bottom = space;
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        /// <summary>
        /// Aus allen vier Koordinatenpunkten der Fensterlaibung wird ein Parallelogram errechnet, wobei die Fensterbreite bzw. -höhe konstant bleibt, wenn sich die Sparren ändern.
        /// Dabei originiert dieses Parallelogram immer im Gebäudekörper.
        /// </summary>
        public virtual Poly3 GetReplacementPoly(Matrix34 M /*Obj2World*/ , Matrix34 MInv /*World2Obj*/ , BaseRoofWindow win)
        {
            try
            {
                // Rafter sizes come from the window's own parent crease, which need not be this
                // one; the initial 0.08 and 0.18 are overwritten at once.
                double num = 0.08;
                double num2 = 0.18;
                double w = 0.05;
                num = win.ParentRoofCrease.GetWoodDimension(RoofComponentType.Rafter, false);
                num2 = win.ParentRoofCrease.GetWoodDimension(RoofComponentType.Rafter, true);
                double num3;
                double num4;
                double num5;
                double num6;
                // Reveal spaces are computed for a depth equal to the rafter height.
                GetTrimmerSpaces(win, num2, out num3, out num4, out num5, out num6);
                // The window origin is lowered by the level Z before the world-to-object mapping,
                // matching the GetMatrix result (without level translation) that the callers pass
                // as M.
                Vector3 v = new Vector3(((BaseObject)win).Transformation.Matrix.Origin);
                v.z -= win.ParentRoofCrease.GetLevelZ();
                Vector3 vector = MInv.MultPoint(v);
                double num7 = w;
                // Half sizes: the width gets the 0.05 margin, the height gets the margin plus one
                // rafter width. E.g. a 0.78×1.18 window with 0.08 rafters gives 0.44 and 0.59 +
                // 0.05 + 0.08 = 0.72, so without reveals the local rectangle spans 0.88 by 1.44
                // around the window centre.
                double num8 = win.Width / 2.0 + num7;
                double num10 = win.Height / 2.0 + num7 + num;
                Poly3 poly = new Poly3();
                // Corner order is fixed: 0 lower-left, 1 lower-right, 2 upper-right, 3 upper-left
                // in local x/y, so points 0 and 3 hold the minimum x and points 0 and 1 the
                // minimum y; the rafter alignment and the merge step depend on this order.
                Vector3 item = new Vector3(vector.x - num8 - num3, vector.y - num10 - num6, 0.0);
                Vector3 item2 = new Vector3(vector.x + num8 + num4, vector.y - num10 - num6, 0.0);
                Vector3 item3 = new Vector3(vector.x + num8 + num4, vector.y + num10 + num5, 0.0);
                Vector3 item4 = new Vector3(vector.x - num8 - num3, vector.y + num10 + num5, 0.0);
                // With a null M the corners stay in local coordinates at z 0;
                // ReplacementHoleMoveCoordinatesNearRafter uses that form when it rebuilds a hole.
                if (M != null)
                {
                    poly.Points.Add(M.MultPoint(item));
                    poly.Points.Add(M.MultPoint(item2));
                    poly.Points.Add(M.MultPoint(item3));
                    poly.Points.Add(M.MultPoint(item4));
                }
                else
                {
                    poly.Points.Add(item);
                    poly.Points.Add(item2);
                    poly.Points.Add(item3);
                    poly.Points.Add(item4);
                }
                return poly;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
            return null;
        }

        /// <summary>
        /// Die Koordinatenpunkte des Parallelogramms werden für das Zeichnen der Holzfaserplatten-Strukturlinien (Draw) angeschrieben.
        /// </summary>
        public static void ReplacementHoleAddEdges(Poly3 edgeCoords, CyRoofSurface hole)
        {
            // Each point becomes one edge with its own edge info of type id 12 that refers to the
            // hole; points are appended, so a hole that already has points gets more.
            foreach (Vector3 v in edgeCoords.Points)
            {
                var cyLinkedHoleEdgeInfo = new CyRoofEdgeInfo(hole);
                cyLinkedHoleEdgeInfo.TypeID = 12;
                var roofEdge = new CyRoofEdge(v.x, v.y, v.z, cyLinkedHoleEdgeInfo);
                hole.Add(roofEdge);
            }
        }

        /// <summary>
        /// Tags the hole with the window; UpdateRoofWindowHoles, FindRoofWindowHole and the rafter
        /// alignment recognise window holes by that tag. A null polygon makes the edge loop throw,
        /// which is logged and gives null.
        /// </summary>
        private CyRoofSurface CreateReplacementHole(Matrix34 M, Matrix34 MInv, BaseRoofWindow win)
        {
            try
            {
                Poly3 replacementPoly = GetReplacementPoly(M, MInv, win);
                var cyRoofSurface = new CyRoofSurface();
                cyRoofSurface.Tag = win;
                ReplacementHoleAddEdges(replacementPoly, cyRoofSurface);
                return cyRoofSurface;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            return null;
        }

        /// <summary>
        /// Adds one hole object to every surface of this crease, so the surfaces share it. Returns
        /// false when the hole cannot be built or anything throws.
        /// </summary>
        private bool AddRoofWindowHole(BaseRoofWindow win)
        {
            try
            {
                Matrix34 aMatrix = GetMatrix(); //obj-to-world
                Matrix34 MInv = Matrix34.Invert(aMatrix); //world-to-obj
                CyRoofSurface cyRoofSurface = CreateReplacementHole(aMatrix, MInv, win);
                if (cyRoofSurface == null)
                {
                    return false;
                }
                foreach (Poly3 poly3 in GetSurfaces())
                {
                    ((CyRoofSurface)poly3).AddHole(cyRoofSurface);
                }
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            return false;
        }

        /// <summary>
        /// Recomputes every window-tagged hole on this crease's surfaces and copies the new corners
        /// into the existing points, so the hole objects and their edge infos remain. The matrices
        /// are computed once, at the first window hole, and the result is true only if at least one
        /// such hole was found. A hole shared by several surfaces is recomputed once per surface
        /// with the same result.
        /// </summary>
        private bool UpdateRoofWindowHoles()
        {
            Matrix34 matrix34 = null;
            Matrix34 matrix35 = null;
            var cyLinkedSurfaces = GetSurfaces();
            foreach (Poly3 poly3 in cyLinkedSurfaces)
            {
                var cyRoofSurface = (CyRoofSurface)poly3;
                if (cyRoofSurface.Holes != null)
                {
                    foreach (Poly3 poly4 in cyRoofSurface.Holes)
                    {
                        var cyRoofSurface2 = (CyRoofSurface)poly4;
                        BaseRoofWindow baseRoofWindow = cyRoofSurface2.Tag as BaseRoofWindow;
                        if (baseRoofWindow != null)
                        {
                            if (matrix34 == null)
                            {
                                matrix34 = GetMatrix(); //obj-to-world
                                matrix35 = Matrix34.Invert(matrix34); //world-to-obj
                            }
                            Poly3 replacementPoly = GetReplacementPoly(matrix34, matrix35, baseRoofWindow);
                            for (int i = 0; i < cyRoofSurface2.Points.Count; i++)
                            {
                                cyRoofSurface2.Points[i].CopyValuesFrom(replacementPoly.Points[i]);
                            }
                        }
                    }
                }
            }
            return matrix34 != null;
        }

        /// <summary>
        /// Widens a window hole sideways until its left and right edges meet the nearest faces of
        /// the neighbouring rafters. A hole with fewer than four points, such as one emptied by the
        /// merge in ReplacementHoleMoveCoordinatesNearRafters, is first rebuilt in local
        /// coordinates from its tagged window.
        /// </summary>
        protected virtual void ReplacementHoleMoveCoordinatesNearRafter(CyRoofSurface winHole, RayXYZArray locAxisRays)
        {
            try
            {
                if (winHole.Points.Count < 4)
                {
                    Matrix34 WorldToObj = Matrix34.Invert(GetMatrix());
                    ReplacementHoleAddEdges(GetReplacementPoly(null, WorldToObj, winHole.Tag as BaseRoofWindow), winHole);
                    if (winHole.Points.Count < 4)
                    {
                        return;
                    }
                }
                BBox3 bBox = winHole.GetBBox();
                double woodDimension = GetWoodDimension(RoofComponentType.Rafter, false);
                RayXYZ rayXYZ = null;
                RayXYZ rayXYZ2 = null;
                // Only rays with |Dir.x| ≤ 0.0001, running along local y, count, and the scan
                // finds neighbours only when they are ordered by increasing x. The left neighbour
                // is the ray before the first one whose right face passes the hole's minimum x;
                // the right neighbour is the first ray whose left face lies beyond the maximum x.
                // The 1E-08 terms make a left face exactly at min x not count as passing it, and a
                // right face exactly at max x count as beyond it.
                for (int num = 0; num < locAxisRays.Rays.Count; num++)
                {
                    RayXYZ rayXYZ3 = locAxisRays.Rays[num] as RayXYZ;
                    if (!(Math.Abs(rayXYZ3.Dir.x) > 0.0001))
                    {
                        double x = rayXYZ3.Org.x + 0.5 * woodDimension - 1E-08;
                        if (rayXYZ == null && x > bBox.min.x && num > 0)
                        {
                            rayXYZ = (locAxisRays.Rays[num - 1] as RayXYZ);
                        }
                        x = rayXYZ3.Org.x - 0.5 * woodDimension + 1E-08;
                        if (rayXYZ2 == null && x > bBox.max.x)
                        {
                            rayXYZ2 = rayXYZ3;
                            break;
                        }
                    }
                }
                // Worked case: rafters at x 0, 0.8 and 1.6, width 0.08, and a hole from 0.5 to
                // 1.2. Ray 1 has the first right face past 0.5, so ray 0 is the left neighbour,
                // and ray 2's left face at 1.56 lies beyond 1.2. The gaps are 0.5 − 0.04 = 0.46
                // and 1.56 − 1.2 = 0.36, so the hole becomes 0.04 to 1.56.
                double num2 = 0.0;
                double num3 = 0.0;
                if (rayXYZ != null)
                {
                    num2 = Math.Max(0.0, bBox.min.x - (rayXYZ.Org.x + 0.5 * woodDimension));
                }
                if (rayXYZ2 != null)
                {
                    num3 = Math.Max(0.0, rayXYZ2.Org.x - 0.5 * woodDimension - bBox.max.x);
                }
                // Gaps up to 0.0001 are ignored; points 0 and 3 form the left edge and points 1
                // and 2 the right edge, following the corner order of GetReplacementPoly.
                if (num2 > 0.0001)
                {
                    winHole.Points[0].x = bBox.min.x - num2;
                    winHole.Points[3].x = winHole.Points[0].x;
                }
                if (num3 > 0.0001)
                {
                    winHole.Points[1].x = bBox.max.x + num3;
                    winHole.Points[2].x = winHole.Points[1].x;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Verschiebt die Koordinaten der Hole Surface der Faction , wenn diese sehr nah an einem Sparren vorbeilaufen, aber nich deren Teil sind.
        /// </summary>
        /// <param name="MatInv">optional matrix</param>
        /// <param name="surfaces">The surfaces where holes should be placed</param>
        /// <param name="localRays">The local rays (wood dimensions).</param>
        public bool ReplacementHoleMoveCoordinatesNearRafters(Matrix34 MatInv, Poly3List surfaces, RayXYZArray localRays)
        {
            // Gathers the window-tagged holes of all given surfaces and returns false when there
            // are none.
            Poly3List poly3List = new Poly3List();
            foreach (Poly3 poly in surfaces)
            {
                CyRoofSurface cyRoofSurface = (CyRoofSurface)poly;
                if (cyRoofSurface.Holes != null)
                {
                    foreach (Poly3 poly2 in cyRoofSurface.Holes)
                    {
                        CyRoofSurface cyRoofSurface2 = (CyRoofSurface)poly2;
                        if (cyRoofSurface2.Tag is BaseRoofWindow)
                        {
                            poly3List.Add(cyRoofSurface2);
                        }
                    }
                }
            }
            if (poly3List.Count < 1)
            {
                return false;
            }
            // Each hole is widened to its neighbouring rafters first, which can make adjacent
            // holes overlap.
            foreach (Poly3 poly3 in poly3List)
            {
                CyRoofSurface winHole = (CyRoofSurface)poly3;
                this.ReplacementHoleMoveCoordinatesNearRafter(winHole, localRays);
            }
            // When the union yields as many polygons as there are holes, nothing overlapped and
            // the holes stay as they are; a null union is treated the same.
            Poly3List poly3List2 = Poly3W.Union(poly3List);
            if (poly3List2 == null || poly3List2.Count == poly3List.Count)
            {
                return true;
            }
            // For each union polygon, the holes with a vertex or an edge midpoint inside it are
            // gathered. When more than one hole falls in, the first takes the union's bounding
            // rectangle (corner order as in GetReplacementPoly) and becomes the union's Tag, while
            // the others lose their points and are tagged with the union polygon instead of their
            // window. E.g. holes over x 0–1 and 0.9–2 with equal y give one union spanning 0–2,
            // which the first hole takes over.
            foreach (Poly3 poly3 in poly3List2)
            {
                Poly3W poly3W = (Poly3W)poly3;
                Poly3List poly3List3 = new Poly3List();
                foreach (Poly3 poly4 in poly3List)
                {
                    CyRoofSurface cyRoofSurface3 = (CyRoofSurface)poly4;
                    for (int i = 0; i < cyRoofSurface3.Points.Count; i++)
                    {
                        int num = i + 1;
                        if (num >= cyRoofSurface3.Points.Count)
                        {
                            num = 0;
                        }
                        Vector3 vector = (cyRoofSurface3.Points[i] + cyRoofSurface3.Points[num]) * 0.5;
                        if (poly3W.IsPointInside(cyRoofSurface3.Points[i]) || poly3W.IsPointInside(vector))
                        {
                            poly3List3.Add(cyRoofSurface3);
                            break;
                        }
                    }
                }
                if (poly3List3.Count > 1)
                {
                    BBox3 bBox = poly3W.GetBBox();
                    CyRoofSurface cyRoofSurface4 = poly3List3[0] as CyRoofSurface;
                    if (cyRoofSurface4 != null)
                    {
                        cyRoofSurface4.Points[0].x = (cyRoofSurface4.Points[3].x = bBox.min.x);
                        cyRoofSurface4.Points[0].y = (cyRoofSurface4.Points[1].y = bBox.min.y);
                        cyRoofSurface4.Points[1].x = (cyRoofSurface4.Points[2].x = bBox.max.x);
                        cyRoofSurface4.Points[2].y = (cyRoofSurface4.Points[3].y = bBox.max.y);
                        poly3W.Tag = cyRoofSurface4;
                        for (int j = 1; j < poly3List3.Count; j++)
                        {
                            CyRoofSurface cyRoofSurface5 = poly3List3[j] as CyRoofSurface;
                            if (cyRoofSurface5 != null)
                            {
                                cyRoofSurface5.Points.Clear();
                                cyRoofSurface5.Tag = poly3W;
                            }
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Searches the holes of every roof polygon of the parent roof element, not only this
        /// crease's surfaces, and stops at the first hole whose Tag is the window. Both outputs
        /// stay null when the parent is not an AECRoofElement or no hole matches.
        /// </summary>
        internal bool FindRoofWindowHole(BaseRoofWindow roofWindow, out CyRoofSurface outerSurface, out CyRoofSurface hole)
        {
            outerSurface = null;
            hole = null;
            AECRoofElement roofElement = ParentSection.ParentObject as AECRoofElement;
            if (roofElement != null)
            {
                var allPolygons = roofElement.Roof.GetRoofPolygons();
                foreach (Poly3 poly in allPolygons)
                {
                    CyRoofSurface cyRoofSurface = (CyRoofSurface)poly;
                    if (cyRoofSurface.Holes != null)
                    {
                        foreach (Poly3 poly2 in cyRoofSurface.Holes)
                        {
                            CyRoofSurface cyRoofSurface2 = (CyRoofSurface)poly2;
                            if (roofWindow == cyRoofSurface2.Tag)
                            {
                                outerSurface = cyRoofSurface;
                                hole = cyRoofSurface2;
                                return true;
                            }
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// A window already in this crease's list whose hole is in the roof refreshes all hole positions. Otherwise
        /// its old hole, found anywhere on the roof, is removed before a new one is added here (also for a window of
        /// the list whose hole the rebuilt surfaces lost). Only the first matching hole is removed.
        /// </summary>
        public virtual bool PlaceRoofWindow(BaseRoofWindow roofWindow)
        {
            int num = -1;
            if (this.roofWindowList != null)
            {
                num = this.roofWindowList.IndexOf(roofWindow);
            }
            CyRoofSurface outerSurface;
            CyRoofSurface cyRoofSurface;
            bool holed = FindRoofWindowHole(roofWindow, out outerSurface, out cyRoofSurface);
            if (num >= 0 && holed)
            {
                return UpdateRoofWindowHoles();
            }
            if (holed)
            {
                outerSurface.Holes.Remove(cyRoofSurface);
            }
            // If the new hole cannot be built, false is returned with any old hole already removed
            // and the window list unchanged.
            if (!AddRoofWindowHole(roofWindow))
            {
                return false;
            }
            if (this.roofWindowList == null)
            {
                this.roofWindowList = new BaseOpeningList();
            }
            // A window already in the list is not added again.
            if (num < 0)
                this.roofWindowList.Add(roofWindow);
            return true;
        }

        /// <summary>
        /// Registers a panel once, creating the list on first use; no geometry changes and the
        /// result is always true.
        /// </summary>
        public virtual bool PlaceRoofPanel(BaseRoofPanel roofPanel)
        {
            int num = -1;
            if (this.roofPanels != null)
                num = this.roofPanels.IndexOf(roofPanel);
            else
                this.roofPanels = new List<BaseRoofPanel>();
            if (num < 0)
            {
                roofPanels.Add(roofPanel);
            }
            return true;
        }

        /// <summary>
        /// Adds the holes of all roof windows of the crease to its surfaces.
        /// </summary>
        internal void AddRoofWindowHoles()
        {
            // Builds one hole per listed window, then adds every hole to every surface of this
            // crease, without removing holes that are already there. The hard cast makes a
            // non-window entry throw, which is logged before any hole has been added.
            try
            {
                if (this.roofWindowList == null)
                {
                    return;
                }
                Poly3List poly3List = new Poly3List();
                Matrix34 aMatrix = GetMatrix();
                Matrix34 matrix = Matrix34.Invert(aMatrix);
                foreach (BaseOpening baseOpening in this.roofWindowList)
                {
                    BaseRoofWindow baseRoofWindow = (BaseRoofWindow)baseOpening;
                    if (baseRoofWindow != null)
                    {
                        CyRoofSurface cyRoofSurface2 = this.CreateReplacementHole(aMatrix, matrix, baseRoofWindow);
                        if (cyRoofSurface2 != null)
                        {
                            poly3List.Add(cyRoofSurface2);
                        }
                    }
                }
                foreach (Poly3 poly3 in GetSurfaces())
                {
                    CyRoofSurface cyRoofSurface3 = (CyRoofSurface)poly3;
                    foreach (Poly3 poly4 in poly3List)
                    {
                        CyRoofSurface hole = (CyRoofSurface)poly4;
                        cyRoofSurface3.AddHole(hole);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Calculates the rotation angle of a rafter cut.
        /// </summary>
        /// <param name="cutAngleStart">The cut angle start.</param>
        /// <param name="eType">The type.</param>
        /// <param name="outResult">The result calculated z-rotation.</param>
        /// <returns>True if all works, otherwise false.</returns>
        internal bool GetCutRotation(double cutAngleStart, eRafterCutType eType, ref double outResult)
        {
            // Gives the z rotation of a rafter cut plane; with a 30° pitch, vertical gives π −
            // pitch = 150°, horizontal 1.5π − pitch = 240°, and right-angled 180° whatever the
            // pitch. Angle-global subtracts both the cut angle and the pitch from 270°,
            // angle-local only the cut angle. Unknown types return false and leave outResult
            // untouched.
            double zRotResult = 0.0;
            switch (eType)
            {
                case eRafterCutType.eVertical:
                    zRotResult = Util.PI - pitch;
                    break;
                case eRafterCutType.eHorizontal:
                    zRotResult = Util.PI * 1.5 - pitch;
                    break;
                case eRafterCutType.eRightAngled:
                    zRotResult = Util.PI;
                    break;
                case eRafterCutType.eAngleGlobal:
                    zRotResult = (Util.PI * 1.5) - cutAngleStart - pitch;
                    break;
                case eRafterCutType.eAngleLocal:
                    zRotResult = (Util.PI * 1.5) - cutAngleStart;
                    break;
                default:
                    return false;
            }
            outResult = zRotResult;
            return true;
        }

        /// <summary>
        /// Clears the cached matrix, then builds the geometry crease for typ: Linear and unknown
        /// types give CyRoofCrease, the wing and shed types a dormer crease constructed with the
        /// parent section. Height, pitch and overhang are always passed on, the width only when
        /// fixWidth exceeds 0.0001, and the parent section is assigned last.
        /// </summary>
        public virtual CyRoofCreaseBase CreateCyRoofCrease(CyRoofSection parent)
        {
            this.matrix = null;

            CyRoofCreaseBase result;
            switch (this.typ)
            {
                case eCreaseTyp.Linear:
                    result = new CyRoofCrease();
                    result.Height = this.Height;
                    result.Pitch = this.Pitch;
                    result.Overhang = this.Overhang;
                    if (this.fixWidth > 0.0001)
                    {
                        result.Width = this.fixWidth;
                        break;
                    }
                    break;
                case eCreaseTyp.WingTriangle:
                    result = new CyDormerCreaseTriangle(parent);
                    result.Height = this.Height;
                    result.Pitch = this.Pitch;
                    result.Overhang = this.Overhang;
                    if (this.fixWidth > 0.0001)
                    {
                        result.Width = this.fixWidth;
                        break;
                    }
                    break;
                case eCreaseTyp.WingTrapezoidal:
                    result = new CyDormerCreaseTrapezoidal(parent);
                    result.Height = this.Height;
                    result.Pitch = this.Pitch;
                    result.Overhang = this.Overhang;
                    if (this.fixWidth > 0.0001)
                    {
                        result.Width = this.fixWidth;
                        break;
                    }
                    break;
                case eCreaseTyp.WingEyebrow:
                    result = new CyDormerCreaseEyebrow(parent);
                    result.Height = this.Height;
                    result.Pitch = this.Pitch;
                    result.Overhang = this.Overhang;
                    if (this.fixWidth > 0.0001)
                    {
                        result.Width = this.fixWidth;
                        break;
                    }
                    break;
                case eCreaseTyp.Shed:
                    result = new CyDormerCreaseShed(parent);
                    result.Height = this.Height;
                    result.Pitch = this.Pitch;
                    result.Overhang = this.Overhang;
                    if (this.fixWidth > 0.0001)
                    {
                        result.Width = this.fixWidth;
                        break;
                    }
                    break;
                case eCreaseTyp.WingArc:
                    result = new CyDormerCreaseArc(parent);
                    result.Height = this.Height;
                    result.Pitch = this.Pitch;
                    result.Overhang = this.Overhang;
                    if (this.fixWidth > 0.0001)
                    {
                        result.Width = this.fixWidth;
                        break;
                    }
                    break;
                default:
                    result = new CyRoofCrease();
                    result.Height = this.Height;
                    result.Pitch = this.Pitch;
                    result.Overhang = this.Overhang;
                    if (this.fixWidth > 0.0001)
                    {
                        result.Width = this.fixWidth;
                    }
                    break;
            }
            result.ParentSection = parent;
            return result;
        }

        /// <summary>
        /// Resolves the stored window GUIDs through the parent object's document and calls
        /// SetParentRoofCrease(this) on each window found; GUIDs that do not resolve to a roof
        /// window are skipped. Without a parent section, parent object or document nothing happens.
        /// </summary>
        public virtual void OnReconstructReferences()
        {
            if (this.ParentSection == null || this.ParentSection.ParentObject == null)
            {
                return;
            }
            Document document = this.ParentSection.ParentObject.Document;
            if (this.roofWindowGuids != null && document != null)
            {
                foreach (Guid objectId in this.roofWindowGuids)
                {
                    var baseRoofWindow = document.FindBaseObjectByGuid(objectId) as BaseRoofWindow;
                    if (baseRoofWindow != null)
                    {
                        baseRoofWindow.SetParentRoofCrease(this);
                    }
                }
            }
        }
        #endregion

        #region Vergleichsroutinen

        /// <summary>
        /// E.g. height 3 and pitch π/4 give "RoofCrease (3.000m, 45.0°)"; a derived type shows its
        /// own name, and the numbers follow the current culture.
        /// </summary>
        public override string ToString()
        {
            return string.Format("{0} ({1:f3}m, {2:f1}°)", GetType().Name, height, Util.RadiansToDegrees(pitch));
        }

        /// <summary>
        /// Equality covers only the type and, within tolerance, height, pitch and overhang; timber
        /// sizes, purlins and flags are ignored, and a derived instance can equal a base instance.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }
            RoofCrease roofCrease = obj as RoofCrease;
            return roofCrease != null && (typ == roofCrease.typ &&
                Util.NearEqual(height, roofCrease.height) &&
                Util.NearEqual(pitch, roofCrease.pitch) &&
                Util.NearEqual(overhang, roofCrease.overhang));
        }

        public override int GetHashCode()
        {
            // Only the type is hashed, because height, pitch and overhang are compared with tolerance.
            return typ.GetHashCode();
        }

        #endregion

        #region Static Members

        /// <summary>
        /// Follows the surface's geometry crease back to its data reference. Returns null for a
        /// non-CyRoofSurface, for a reference that is not a RoofCrease, or on any exception such as
        /// a surface without a crease.
        /// </summary>
        public static RoofCrease GetCreaseDataRef(Poly3 poly)
        {
            try
            {
                CyRoofSurface cyRoofSurface = poly as CyRoofSurface;
                if (cyRoofSurface != null)
                {
                    return cyRoofSurface.Crease.CreaseDataReference as RoofCrease;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
            return null;
        }

        #endregion

        #region M3d Properties and Methods

        /// <summary>
        /// Computes the matrix lazily from the crease reference and caches it until ResetMatrix or
        /// CreateCyRoofCrease clears it; each call returns a new Matrix34 built from the cache.
        /// Without a crease reference the result is null, and exceptions are logged at debug level
        /// and give null too.
        /// </summary>
        public Matrix34 GetMatrix()
        {
            try
            {
                if (matrix == null)
                {
                    if (creaseReference != null)
                    {
                        matrix = creaseReference.ComputeMatrix();
                    }
                    else
                    {
                        return null;
                    }
                }
                return new Matrix34(matrix);
            }
            catch (Exception ex)
            {
                Logging.Log(this, "GetMatrix", ex.Message, LoggingType.Debug);
            }
            return null;
        }

        /// <summary>
        /// Level Z of the parent roof element, or 0 when the parent object is not an
        /// AECRoofElement.
        /// </summary>
        public double GetLevelZ()
        {
            var roof = this.ParentSection.ParentObject as AECRoofElement;
            return roof?.GetLevelZ() ?? 0.0;
        }

        /// <summary>
        /// Inverse of EavesHeight: an eaves level of 2.5 with overhang 0.5 at 45° gives 2.5 + 0.5·1
        /// = 3.0. If the computation throws, the height falls back to the eaves level.
        /// </summary>
        public void SetHeight(double eavesHeight)
        {
            try
            {
                height = eavesHeight + Overhang * Util.Tan(pitch);
            }
            catch (Exception ex)
            {
                height = eavesHeight;
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Maps the local z axis through the crease matrix without normalising; without a matrix it
        /// returns the world z unit vector.
        /// </summary>
        public Vector3 GetCreaseNormal()
        {
            Matrix34 m = GetMatrix();
            if (m != null)
            {
                return m.MultNormalNotNormalize(new Vector3(0, 0, 1));
            }
            return new Vector3(Vector3.unitZ);
        }

        /// <summary>
        /// Gets the surfaces related to this crease from the wing layer.
        /// </summary>
        /// <param name="layer"></param>
        /// <returns>Gibt ein Poly3List-Objekt mit allen 3D Surfaces von dieser Crease zurück</returns>
        public Poly3List GetSurfaces(CyRoofStyle layer)
        {
            // Scans the layer's sections for the first geometry crease whose data reference is
            // this instance and returns its surfaces; the list is empty when none matches and null
            // on an exception, unlike the parameterless overload, which returns an empty list.
            try
            {
                Poly3List poly3List = new Poly3List();
                int sectionCount = layer.GetSectionCount();
                for (int index = 0; index < sectionCount; ++index)
                {
                    CyRoofSection roofSection = layer.GetSection(index);
                    for (int i = 0; i < roofSection.GetCreaseCount(); ++i)
                    {
                        CyRoofCreaseBase roofCrease = roofSection.GetCrease(i);
                        if (this == roofCrease.CreaseDataReference)
                        {
                            for (int j = 0; j < roofCrease.GetSurfaceCount(); ++j)
                            {
                                poly3List.Add(roofCrease.GetSurface(j));
                            }
                            return poly3List;
                        }
                    }
                }
                return poly3List;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            return null;
        }

        /// <summary>
        /// Reads the surfaces straight from the crease reference, skipping null entries; the list
        /// is empty without a reference or on an exception.
        /// </summary>
        public Poly3List GetSurfaces()
        {
            try
            {
                var poly3List = new Poly3List();
                if (creaseReference != null)
                {
                    int surfaceCount = creaseReference.GetSurfaceCount();
                    for (int i = 0; i < surfaceCount; ++i)
                    {
                        CyRoofSurface outerSurface = creaseReference.GetSurface(i);
                        if (outerSurface != null)
                            poly3List.Add(outerSurface);
                    }
                }
                return poly3List;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            return new Poly3List();
        }

        /// <summary>
        /// Verschiebt die Crease in der z-Ebene um den Wert z, also in oder gegen die Höhe der Dachtraufe
        /// </summary>
        public void MoveZ(double z)
        {
            // Purlin support heights move by the same amount, e.g. z = 0.2 lifts height 3.0 to 3.2
            // and a purlin at 2.9 to 3.1, keeping their distance to the crease.
            height += z;
            foreach (TemplatePurlin templatePurlin in Purlins)
            {
                templatePurlin.SuppHeight += z;
            }
        }

        /// <summary>
        /// The first cut's rotation a turns the unit vector (0, cos a, sin a) into the first normal
        /// before the matrix maps it to world space; e.g. a vertical cut at 45° pitch gives a =
        /// 135° and (0, −0.707, 0.707). DisToN2 starts as the quarter-turned direction scaled by
        /// HeadDistance. The result is true whenever n1 is set, even if the second cut fails.
        /// </summary>
        public bool GetRafterHeadPlaneDirs(out Vector3 n1, out Vector3 DisToN2, out Vector3 n2)
        {
            n1 = null;
            n2 = null;
            DisToN2 = null;
            try
            {
                Matrix34 m = GetMatrix();
                double num = 0.0;
                if (this.GetCutRotation(rafter.CutAngle1, rafter.CutType1, ref num))
                {
                    n1 = m.MultNormalNotNormalize(new Vector3(0.0, Util.Cos(num), Util.Sin(num)));
                    num += Util.PI_HALF;
                    DisToN2 = m.MultNormalNotNormalize(new Vector3(0.0, Util.Cos(num), Util.Sin(num))) * rafter.HeadDistance;
                    // GetCutRotation overwrites num on success, so the quarter turn added above
                    // does not carry into the second cut; on failure n2 stays null and DisToN2
                    // keeps only its first part.
                    if (this.GetCutRotation(rafter.CutAngle2, rafter.CutType2, ref num))
                    {
                        n2 = m.MultNormalNotNormalize(new Vector3(0.0, Util.Cos(num), Util.Sin(num)));
                        num += Util.PI_HALF;
                        // Half of the second cut's quarter-turned direction is added to the
                        // offset.
                        Vector3 v = m.MultNormalNotNormalize(new Vector3(0.0, Util.Cos(num), Util.Sin(num))) * 0.5;
                        DisToN2 += v;
                    }
                }
                return (n1 != null);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            return false;
        }

        /// <summary>
        /// Kopiert alle Eigenschaften der Crease in die Ziel-Crease "destination" 
        /// wenn diese nicht gleich sind.
        /// </summary>
        /// <param name="destination">Ziel-Crease</param>
        /// <exception cref="BaseArgumentNullException">When destination is null.</exception>
        public virtual void CopyValuesTo(RoofCrease destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }
            // Afterwards the destination's purlins and rafter are reparented to the destination
            // itself.
            CopyValues(this, destination);
            destination.UpdateParentReferences();
        }

        /// <summary>
        /// Kopiert alle Eigenschaften der Crease source in die Crease "this"
        /// wenn diese nicht gleich sind.
        /// </summary>
        /// <param name="source">Crease deren Eigenschaften kopiert werden sollen.</param>
        /// <exception cref="BaseArgumentNullException">When source is null.</exception>
        public virtual void CopyValuesFrom(RoofCrease source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            if (source == this)
            {
                return;
            }
            // The copy constructor relies on this path, including the reparenting that follows.
            CopyValues(source, this);
            UpdateParentReferences();
        }

        /// <summary>
        /// Wird nach Clone() oder CopyValuesFrom() aufgerufen.
        /// Aktualisiert übergeordnete Referenzen.
        /// </summary>
        internal void UpdateParentReferences()
        {
            // Reassigns the parent of every purlin and of the rafter to this instance, so objects
            // taken over from another crease report this one.
            foreach (TemplatePurlin templatePurlin in this.Purlins)
            {
                templatePurlin.ParentCrease = this;
            }
            this.Rafter.Parent = this;

        }

        /// <summary>
        /// Dachpass-XML Export.
        /// Aus der angegebenen Dimensionsart wird die dazugehörige Holzdimension geholt. (Breite, Höhe, Breite bzw. Höhe)
        /// </summary>
        /// <param name="componentType">the component for which dimensions should be retrieved</param>
        /// <param name="retrieveHeight"><c>true</c> if the height of the component wanted (y), <c>false</c> then the width is retrieved (x)</param>
        /// <returns>the wood dimension as double</returns>
        public double GetWoodDimension(RoofComponentType componentType, bool retrieveHeight)
        {
            // The rafter case is also the fallback for any other type, including collar board and
            // hip or valley rafter. The centre purlin case adds a default purlin when none exists.
            // Exceptions, e.g. no parent section for the ridge purlin, return 0.
            try
            {
                switch (componentType)
                {
                    case RoofComponentType.Rafter:
                    default:
                        return retrieveHeight ? this.rafter.Height : this.rafter.Width;
                    case RoofComponentType.CollarBeam:
                        return retrieveHeight ? this.collarBeamHeight : this.collarBeamWidth;
                    case RoofComponentType.CentrePurlin:
                        if (this.purlins.Count < 1)
                        {
                            this.purlins.Add(GetDefaultCentrePurlin());
                        }
                        return retrieveHeight ? purlins[0].Size.y : purlins[0].Size.x;
                    case RoofComponentType.RidgePurlin:
                        return retrieveHeight ? parentSection.RidgePurlin.Size.y : ParentSection.RidgePurlin.Size.x;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return 0;
            }
        }

        /// <summary>
        /// Dachpass-XML Export.
        /// Holzdimension setzen.
        /// </summary>
        /// <param name="componentType">Bauteil.</param>
        /// <param name="setHeight"><c>true</c> um Höhe einer Holzdimension zu setzen. 
        /// Sonst <c>false</c> um Breite einer Holzdimension zu setzen.</param>
        /// <param name="dimension">Die gesetzte Dimension.</param>
        public void SetWoodDimension(RoofComponentType componentType, bool setHeight, double dimension)
        {
            // Collar board sizes are written to the parent roof's valley board size, which applies
            // to the whole roof; ridge purlin, hip or valley rafter and unknown types only write a
            // trace message and change nothing.
            try
            {
                switch (componentType)
                {
                    case RoofComponentType.Rafter:
                        if (setHeight)
                        {
                            this.rafter.Height = dimension;
                        }
                        else
                        {
                            this.rafter.Width = dimension;
                        }
                        break;
                    case RoofComponentType.CollarBeam:
                        if (setHeight)
                        {
                            this.collarBeamHeight = dimension;
                        }
                        else
                        {
                            this.collarBeamWidth = dimension;
                        }
                        break;
                    case RoofComponentType.CentrePurlin:
                        if (this.purlins.Count < 1)
                        {
                            this.purlins.Add(GetDefaultCentrePurlin());
                        }
                        if (setHeight)
                        {
                            purlins[0].Size.y = dimension;
                        }
                        else
                        {
                            purlins[0].Size.x = dimension;
                        }
                        break;
                    case RoofComponentType.CollarBoard:
                        if (setHeight)
                        {
                            ParentRoof.RoofProps.SizeValleyBoard.y = dimension;
                        }
                        else
                        {
                            ParentRoof.RoofProps.SizeValleyBoard.x = dimension;
                        }
                        break;
                    case RoofComponentType.RidgePurlin:
                    case RoofComponentType.HipValleyRafter:
                    default:
                        Trace.WriteLine("Fehler, unbekante Holzdimanesion!");
                        break;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Bauteil wird benutzt.
        /// </summary>
        /// <param name="componentType">Bauteiltyp.</param>
        /// <returns></returns>
        public bool IsComponentUsed(RoofComponentType componentType)
        {
            // The centre purlin rule also covers unlisted types: used only when its flag is set
            // and at least one purlin exists. The ridge purlin state belongs to the parent
            // section.
            switch (componentType)
            {

                case RoofComponentType.CentrePurlin:
                default:
                    return withCentrePurlin && purlins.Count > 0;
                case RoofComponentType.RidgePurlin:
                    return ParentSection.RidgePurlin.ToCreate;
                case RoofComponentType.CollarBeam:
                    return withCollarBeam;
                case RoofComponentType.Rafter:
                    return withRafter;
            }
        }

        /// <summary>
        /// Bauteil benutzen.
        /// </summary>
        /// <param name="componentType">Bauteiltyp.</param>
        /// <param name="isUsed">Bauteil nutzen.</param>
        public void SetComponentUsed(RoofComponentType componentType, bool isUsed)
        {
            // The ridge purlin flag is written to the shared parent section; hip or valley rafters
            // and other types are ignored.
            switch (componentType)
            {
                case RoofComponentType.CentrePurlin:
                    this.withCentrePurlin = isUsed;
                    break;
                case RoofComponentType.RidgePurlin:
                    ParentSection.RidgePurlin.ToCreate = isUsed;
                    break;
                case RoofComponentType.CollarBeam:
                    this.withCollarBeam = isUsed;
                    break;
                case RoofComponentType.Rafter:
                    withRafter = isUsed;
                    break;
                case RoofComponentType.HipValleyRafter:
                    break;
            }
        }

        /// <summary>
        /// Populates a SerializationInfo with the data needed to serialize the target object.
        /// </summary>
        /// <param name="info">The SerializationInfo to populate with data.</param>
        /// <param name="context">The destination for this serialization.</param>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Keys must match those read by the deserialization constructor; floor height preset,
            // crease reference, parent section and panels are not written.
            info.AddValue("typ", typ);
            info.AddValue("height", height);
            info.AddValue("pitch", pitch);
            info.AddValue("projection", overhang);
            info.AddValue("constructionThickness", constructionThickness);
            info.AddValue("fixWith", fixWidth);
            info.AddValue("rafter", rafter);
            info.AddValue("collarBeamWidth", collarBeamWidth);
            info.AddValue("collarBeamHeight", collarBeamHeight);
            info.AddValue("collarBeamHeightBE", collarBeamHeightBE);
            info.AddValue("purlins", purlins);
            info.AddValue("withCentrePurlin", withCentrePurlin);
            info.AddValue("withCollarBeam", withCollarBeam);
            info.AddValue("withRafter", withRafter);
            info.AddValue("collarBeamOpt", collarBeamOpt);
            info.AddValue("cornice", cornice);
            info.AddValue("rafterRidgeType", rafterRidgeType);
            info.AddValue("roofCladdingThickness", roofCladdingThickness);
            // When a window list exists, the GUID list is rebuilt from it; otherwise the GUIDs
            // read at load time are written back unchanged, so links not yet resolved survive a
            // save.
            if (this.roofWindowList != null)
            {
                if (this.roofWindowGuids != null)
                {
                    this.roofWindowGuids.Clear();
                }
                foreach (BaseOpening baseOpening in this.roofWindowList)
                {
                    BaseRoofWindow baseRoofWindow = (BaseRoofWindow)baseOpening;
                    if (this.roofWindowGuids == null)
                    {
                        this.roofWindowGuids = new GuidCollList();
                    }
                    this.roofWindowGuids.Add(baseRoofWindow.ObjectGuid);
                }
            }
            info.AddValue("RoofWindows", this.roofWindowGuids);
        }

        /// <summary>
        /// Gets the fastening lines (line3List) of the crease for e.g. a surface fastening.
        /// </summary>
        /// <param name="axisType"></param>
        /// <returns>Line3List</returns>
        public virtual Line3List GetFasteningLines(eRoofCreaseAxisType axisType)
        {
            // Only the rafter axis type produces lines, one per ray from Org to End; any
            // exception, such as an unset axis field, yields an empty list, as do the other axis
            // types.
            if (axisType == eRoofCreaseAxisType.Rafter)
            {
                try
                {
                    Line3List line3List = new Line3List();
                    for (int i = 0; i < this.RafterAxisField.Count; i++)
                    {
                        line3List.Add(new Line3(this.RafterAxisField.Item(i).Org, this.RafterAxisField.Item(i).End));
                    }
                    return line3List;
                }
                catch
                {
                }
            }
            return new Line3List();
        }

        #endregion M3d Members

        /// <summary>
        /// Gets the wind zone under position.
        /// </summary>
        /// <param name="pos">The position.</param>
        /// <returns></returns>
        public virtual string GetWindZoneUnderPos(Vector2 pos)
        {
            // Returns an empty string for every position; being virtual, it lets a derived crease
            // supply zone data.
            return "";
        }
    }
}
