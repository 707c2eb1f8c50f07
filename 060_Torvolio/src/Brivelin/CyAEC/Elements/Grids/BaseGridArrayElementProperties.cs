/*
 * Holds the settings shared by grid row and column elements: line and fill display properties,
 * nominal and area-related sizes, fixed dimensions, profile files and materials, profile texture
 * mapping, and a two-slot border array. Copying goes through the private
 * CopyArraySpecificSettings, which both the copy constructor and CopyValuesTo call. A field added
 * here has to be added there, to GetObjectData and to the deserializing constructor, or it is lost
 * on cloning or saving. Profile file paths are stored in relative form and returned in absolute
 * form. The row and column subclasses add no data of their own and only give the two border slots
 * names.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.Serialization;
using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyAEC.Elements.Profile;
using Brivelin.CyAEC.Properties;
using Brivelin.CyCatalog;
using Brivelin.CyCore;
using Brivelin.CyCore.Grids;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.Parameters;
using Brivelin.CyGUI.Parameters.Dialogs;
using Brivelin.CyGUI.Parameters.Pages;
using Brivelin.CyMath;
using Brivelin.CyMath.Factories;
using Brivelin.BridaRen.Projects.Constructs;
using Brivelin.BridaRen.Projects.GridElements;
using Brivelin.CyPlugIn;
using Brivelin.CyRoof;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.CyVisu.GeometryTypes;
using Brivelin.CyVisu.Interfaces;
using Brivelin.CyGUI;
using Brivelin.CyVisu.Materials;
using Brivelin.CyAEC.Elements.Structure;
using Brivelin.CyAEC.Materials;
using Brivelin.CyCore.Setting;
using Brivelin.CyVisu.GeometryTypes.Components;

namespace Brivelin.CyAEC.Elements.Grids
{
    /// <summary>
    /// Eigenschaften eleiem STB-Reihenelement.
    /// </summary>
    [Serializable]
    public class BaseGridArrayElementProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        #region Variable declarations
        /// <summary>
        /// Füllungseigenschaften.
        /// </summary>
        private readonly FillProperties m_FillProps = 
            new FillProperties(FillStyle.Color, Color.Transparent);
        /// <summary>
        /// Linieneigenschaften.
        /// </summary>
        private readonly LineProperties m_LineProps = 
            new LineProperties(0.0f, Color.Black);


        /// <summary>
        /// Breite.
        /// </summary>
        private double m_Width;
        /// <summary>
        /// Höhe.
        /// </summary>
        private double m_Height;
        /// <summary>
        /// Flächenbezogene Breite.
        /// </summary>
        private double m_RealWidth;
        /// <summary>
        /// Flächenbezogene Höhe.
        /// </summary>
        private double m_RealHeight;
        /// <summary>
        /// Feste Maße.
        /// </summary>
        private List<double> m_FixDimensions = new List<double>();
        /// <summary>
        /// Gleiche Höhe.
        /// </summary>
        private bool m_EqualHeights = false;
        /// <summary>
        /// Option für den Abgleich mit vorhandenen Elementen.
        /// </summary>
        private GridResizeOptions m_ResizeOptions = GridResizeOptions.ResizeAfter;
        /// <summary>
        /// Profile-creation flag, exposed through CreateProfiles and carried through copying and
        /// serialization under the key createProfiles.
        /// </summary>
        private bool m_CreateProfiles = false;
        /// <summary>
        /// Flag exposed through DrawHelpElement, carried through copying and serialization under
        /// the key drawHelpElement.
        /// </summary>
        private bool m_DrawHelpElement = false;
        /// <summary>
        /// Profil horizontal 
        /// </summary>
        private string m_ProfileFileH = null;
        /// <summary>
        /// Profil vertikal
        /// </summary>
        private string m_ProfileFileV = null;
        /// <summary>
        /// ID des Materials über die Projektverwaltung.
        /// </summary>
        private int m_MaterialId;
        /// <summary>
        /// ID des Profilmaterials über die Projektverwaltung.
        /// </summary>
        private int m_ProfileMaterialId;
        /// <summary>
        /// Texturausrichtung des Profils.
        /// </summary>
        private readonly Transform3D m_TexTransfProfile = new Transform3D();
        /// <summary>
        /// Mapping-Offset.
        /// </summary>
        private Vector3 m_ProfileOffset = new Vector3();
        /// <summary>
        /// Mapping-Skalierung.
        /// </summary>
        private Vector3 m_ProfileScale = new Vector3(1.0, 1.0, 1.0);
        /// <summary>
        /// Aktuelles Material des Profils.
        /// </summary>
        private AECMaterial m_ProfileMaterial = null;

        /// <summary>
        /// Two border values. Column properties read slot 0 as BorderLeft and slot 1 as
        /// BorderRight, and row properties read them as BorderBottom and BorderTop.
        /// CopyArraySpecificSettings copies both slots into the destination's existing array, so
        /// both arrays need at least two elements.
        /// </summary>
        protected double[]  borders = new double[2];
        /// <summary>
        /// Flag exposed through NoElements, copied and serialized under the key noElements.
        /// </summary>
        private bool m_bNoElements;
        /// <summary>
        /// Flag exposed through IgnoreOpenings, copied and serialized under the key ignoreOpenings.
        /// </summary>
        private bool m_bIgnoreOpenings;

        #endregion
        
        #region Constructors / Public
        /// <summary>
        /// Konstruktor.
        /// </summary>
        /// <param name="source">Die zu kopierenden Eigenschaften.</param>
        public BaseGridArrayElementProperties(BaseGridArrayElementProperties source)
            : base(source)
        {
            // Gives this instance its own transform before the copy below, because
            // CopyArraySpecificSettings copies the source transform's values into
            // destination.m_TexTransfProfile rather than handing over the source's object.
            this.m_TexTransfProfile = new Transform3D();
            // Called on the source because the method copies from its own instance into the
            // argument. It runs after base(source) has handled the inherited part.
            source.CopyArraySpecificSettings(this);
        }

        /// <summary>
        /// Konstruktor.
        /// </summary>
        /// <param name="type">Elementtyp.</param>
        public BaseGridArrayElementProperties(Type type, int subType)
            : base(type, subType)
        {
            // Each new instance starts with its own texture transform object, which copies later
            // fill by value.
            this.m_TexTransfProfile = new Transform3D();
        }

        /// <summary>
        /// Konstruktor.
        /// </summary>
        public BaseGridArrayElementProperties()
            : base(typeof (BaseGridElement), 0)
        {
            this.m_TexTransfProfile = new Transform3D();
        }

        #region Serialization

        /// <summary>
        /// Konstruktor zum deserialisieren.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected BaseGridArrayElementProperties
            (
            SerializationInfo info,
            StreamingContext context
            )
            : base(info, context)
        {
            // Values are read in a fixed order inside one try block. The first missing or
            // mismatched key throws, the catch swallows it, and every field after that point keeps
            // its field-initializer value. For example, a stream without realHeight keeps height
            // and width, leaves RealHeight and RealWidth at 0, FixDimensions as an empty list,
            // ProfileScale at (1,1,1) and Borders as two zeros.
            try
            {
                // The as casts store null if the serialized value is null, while the other
                // constructors always give these two fields an instance.
                m_FillProps = info.GetValue("fillProps", typeof(FillProperties)) as FillProperties;
                this.m_LineProps = info.GetValue("lineProps", typeof(LineProperties)) as LineProperties;
                this.m_Height = info.GetDouble("height");
                this.m_Width = info.GetDouble("width");
                this.m_RealHeight = info.GetDouble("realHeight");
                this.m_RealWidth = info.GetDouble("realWidth");
                this.m_FixDimensions = info.GetValue("fixDimensions", typeof(List<double>)) as List<double>;
                this.m_CreateProfiles = info.GetBoolean("createProfiles");
                this.m_DrawHelpElement = info.GetBoolean("drawHelpElement");
                this.m_MaterialId = info.GetInt32("materialId");
                this.m_ProfileMaterialId = info.GetInt32("profileMaterialId");
                // The deserialized transform replaces the instance from the field initializer;
                // everywhere else in this class transform values are copied into an existing
                // object.
                this.m_TexTransfProfile = (Transform3D)info.GetValue("texTransformProfile", typeof(Transform3D));
                this.m_ProfileOffset = (Vector3)info.GetValue("profileOffset", typeof(Vector3));
                this.m_ProfileScale = (Vector3)info.GetValue("profileScale", typeof(Vector3));
                this.m_ProfileMaterialId = info.GetInt32("profileMaterialId");
                this.m_ProfileMaterial = (AECMaterial)info.GetValue("profileMaterial", typeof(AECMaterial));
                // Paths are restored exactly as written by GetObjectData, that is in the stored
                // relative form, without passing through the property setters.
                this.m_ProfileFileH = info.GetString("profileFileH");
                this.m_ProfileFileV = info.GetString("profileFileV");
                borders = (double[])info.GetValue("borders", typeof(double[]));
                m_bNoElements = info.GetBoolean("noElements");
                this.m_bIgnoreOpenings = info.GetBoolean("ignoreOpenings");
                this.m_EqualHeights = info.GetBoolean("equalHeights");
            }
            catch
            {
                // older data may lack some of these values
            }
        }
        #endregion
        #endregion

        #region Values
        /// <summary>
        /// Kopiert die Werte in die Zielklasse.
        /// </summary>
        /// <param name="destination">Zielklasse.</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            #region Validate arguments.
            if (default(CyDialogData) == destination)
                throw new BaseArgumentNullException("destination");
            // Copying an instance onto itself would change nothing, so the method returns before
            // the cast and the copy.
            if (destination == this) return;
            #endregion

            BaseGridArrayElementProperties d = (BaseGridArrayElementProperties)destination;

            if (default(BaseGridArrayElementProperties) == d)
                throw new BaseArgumentException
                    (
                    "Parameter has not type 'SurfaceProperties'.",
                    "destination"
                    );

            // Copies only the fields declared in this class. The row and column overrides reach
            // this through base.CopyValuesTo and then run their own copy step.
            this.CopyArraySpecificSettings(d);
        }

        /// <summary>
        /// Erstellt einen Klon des Objektes.
        /// </summary>
        /// <returns>Klon.</returns>
        public override object Clone()
        {
            // Cloning uses the copy constructor, so the clone gets its own line, fill, transform,
            // fixed-dimension list and border array but shares the same ProfileMaterial object.
            return new BaseGridArrayElementProperties(this);
        }
        #endregion

        #region Properties


        /// <summary>
        /// Gibt die Füllungseigenschaften an.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strElementFillProps",
            AssignablePropertyType.Drawing)]
        public FillProperties FillProps { get { return this.m_FillProps; } }



        /// <summary>
        /// Breite des Elementes.
        /// </summary>
        public double Width { get { return this.m_Width; } set { this.m_Width = value; } }
        /// <summary>
        /// Höhe des Elementes.
        /// </summary>
        public double Height { get { return this.m_Height; } set { this.m_Height = value; } }
        /// <summary>
        /// Flächenbezogene Breite des Elementes.
        /// </summary>
        public double RealWidth { get { return this.m_RealWidth; } set { this.m_RealWidth = value; } }
        /// <summary>
        /// Flächenbezogene Höhe des Elementes.
        /// </summary>
        public double RealHeight { get { return this.m_RealHeight; } set { this.m_RealHeight = value; } }
        /// <summary>
        /// Copied by CopyArraySpecificSettings but not written by GetObjectData, so a deserialized
        /// instance holds ResizeAfter from the field initializer.
        /// </summary>
        public GridResizeOptions ResizeOptions { get { return this.m_ResizeOptions; } set { this.m_ResizeOptions = value; } }

        /// <summary>
        /// Resolves the stored relative path to an absolute one through ProfileLoader on every
        /// read. A null or empty stored value reads as string.Empty.
        /// </summary>
        public string ProfileFileH
        {
            get
            {
                if (string.IsNullOrEmpty(this.m_ProfileFileH))
                    return string.Empty;
                return ProfileLoader.GetAbsoluteProfilePath(this.m_ProfileFileH);
            }
            set
            {
                // A null or empty value clears the stored path directly. Any other value is
                // converted to relative form, and if that conversion yields null or empty the
                // assignment is ignored and the previous path stays.
                if (string.IsNullOrEmpty(value))
                {
                    this.m_ProfileFileH = value;
                    return;
                }
                string path = ProfileLoader.GetRelativeProfilePath(value);
                if (!string.IsNullOrEmpty(path))
                    this.m_ProfileFileH = path;
            }
        }

        /// <summary>
        /// Same relative/absolute handling as ProfileFileH, applied to the vertical profile path.
        /// </summary>
        public string ProfileFileV
        {
            get
            {
                if (string.IsNullOrEmpty(this.m_ProfileFileV))
                    return string.Empty;
                return ProfileLoader.GetAbsoluteProfilePath(this.m_ProfileFileV);
            }
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    this.m_ProfileFileV = value;
                    return;
                }
                string path = ProfileLoader.GetRelativeProfilePath(value);
                if (!string.IsNullOrEmpty(path))
                    this.m_ProfileFileV = path;
            }
        }

        /// <summary>
        /// The setter stores the given list object itself, so later edits to that list show up
        /// here. Copies and clones get a new list with the same values.
        /// </summary>
        public List<double> FixDimensions { get { return this.m_FixDimensions; } set { this.m_FixDimensions = value; } }
        public bool EqualHeights { get { return this.m_EqualHeights; } set { this.m_EqualHeights = value; } }
        public int MaterialId { get { return this.m_MaterialId; } set { this.m_MaterialId = value; } }
        public int ProfileMaterialId { get { return this.m_ProfileMaterialId; } set { this.m_ProfileMaterialId = value; } }
        public bool CreateProfiles { get { return this.m_CreateProfiles; } set { this.m_CreateProfiles = value; } }
        public Vector3 ProfileOffset { get { return this.m_ProfileOffset; } set { this.m_ProfileOffset = value; } }
        public Vector3 ProfileScale { get { return this.m_ProfileScale; } set { this.m_ProfileScale = value; } }
        public bool DrawHelpElement { get { return this.m_DrawHelpElement; } set { this.m_DrawHelpElement = value; } }
        /// <summary>
        /// Assigned by reference, and CopyArraySpecificSettings hands the same material object to
        /// the destination.
        /// </summary>
        public AECMaterial ProfileMaterial { get { return this.m_ProfileMaterial; } set { this.m_ProfileMaterial = value; } }
        /// <summary>
        /// Replacing the array is allowed, but copying and the row/column border properties index
        /// slots 0 and 1, so a replacement needs at least two elements.
        /// </summary>
        public double[] Borders { get { return this.borders; } set { this.borders = value; } }
        public bool NoElements { get { return this.m_bNoElements; } set { this.m_bNoElements = value; } }
        public bool IgnoreOpenings { get { return this.m_bIgnoreOpenings; } set { this.m_bIgnoreOpenings = value; } }
        #endregion

        #region Parameters
        /// <summary>
        /// Fügt der angegebenen Parameterdialog-Seiten-Sammlung benötigte
        /// Eigenschaftsseiten hinzu.
        /// </summary>
        /// <param name="args">Argumente.</param>
        public virtual bool AddDialogPages(CyDialogPageArgs args)
        {
            // Adds no pages and returns false. The row and column subclasses override this to
            // raise the page events and return true.
            return false;
        }
        #endregion

        #region GetObjectData
        /// <summary>
        /// Serialisiert das Objekt.
        /// </summary>
        /// <param name="info">Datencontainer.</param>
        /// <param name="context">Streaming-Kontext.</param>
        public override void GetObjectData
            (
                SerializationInfo info,
                StreamingContext context
            )
        {
            // Base values are written first. Each key below must match the string the
            // deserializing constructor reads. A key renamed on only one side makes that read
            // throw, and the values read after it are dropped.
            base.GetObjectData(info, context);

            info.AddValue("fillProps", this.m_FillProps);
            info.AddValue("lineProps", this.m_LineProps);
            info.AddValue("height", this.m_Height);
            info.AddValue("width", this.m_Width);
            info.AddValue("fixDimensions", this.m_FixDimensions);
            // Read back last by the deserialising constructor.
            info.AddValue("equalHeights", this.m_EqualHeights);
            info.AddValue("createProfiles", this.m_CreateProfiles);
            info.AddValue("drawHelpElement", this.m_DrawHelpElement);
            info.AddValue("realHeight", this.m_RealHeight);
            info.AddValue("realWidth", this.m_RealWidth);
            info.AddValue("materialId", this.m_MaterialId);
            info.AddValue("profileMaterialId", this.m_ProfileMaterialId);
            info.AddValue("texTransformProfile", this.m_TexTransfProfile);
            info.AddValue("profileOffset", m_ProfileOffset);
            info.AddValue("profileScale", m_ProfileScale);
            info.AddValue("profileMaterial", m_ProfileMaterial);
            info.AddValue("profileFileH", m_ProfileFileH);
            info.AddValue("profileFileV", m_ProfileFileV);
            info.AddValue("borders", borders);
            info.AddValue("noElements", m_bNoElements);
            info.AddValue("ignoreOpenings", m_bIgnoreOpenings);
        }
        #endregion
        #region Implementation

        /// <summary>
        /// Copies all fields declared in this class into destination. Line, fill, transform and
        /// border values are written into the destination's existing objects rather than replacing
        /// them, so those objects stay the same instances on the destination.
        /// </summary>
        private void CopyArraySpecificSettings(BaseGridArrayElementProperties destination)
        {
            this.m_LineProps.CopyValuesTo(destination.m_LineProps);
            this.m_FillProps.CopyValuesTo(destination.m_FillProps);
            destination.m_Height = this.m_Height;
            destination.m_Width = this.m_Width;
            destination.m_ResizeOptions = this.m_ResizeOptions;
            // A null list stays null; otherwise the destination gets a new list with the same
            // values, so editing one instance's fixed dimensions does not affect the other.
            destination.m_FixDimensions = this.m_FixDimensions == null ? null : new List<double>(this.m_FixDimensions);
            destination.m_EqualHeights = this.m_EqualHeights;
            // The raw stored relative paths are copied, so no ProfileLoader conversion happens
            // here.
            destination.m_ProfileFileH = this.m_ProfileFileH;
            destination.m_ProfileFileV = this.m_ProfileFileV;
            destination.m_CreateProfiles = this.m_CreateProfiles;
            destination.m_DrawHelpElement = this.m_DrawHelpElement;
            destination.m_RealHeight = this.m_RealHeight;
            destination.m_RealWidth = this.m_RealWidth;
            destination.m_MaterialId = this.m_MaterialId;
            destination.m_ProfileMaterialId = this.m_ProfileMaterialId;
            this.m_TexTransfProfile.CopyValuesTo(destination.m_TexTransfProfile);
            destination.m_ProfileOffset = this.m_ProfileOffset;
            destination.m_ProfileScale = this.m_ProfileScale;
            // Goes through the property, which assigns the same material object rather than a
            // copy.
            destination.ProfileMaterial = this.ProfileMaterial;
            // Element-wise copy into the destination's own array. Either array having fewer than
            // two entries makes this throw IndexOutOfRangeException.
            destination.borders[0] = borders[0];
            destination.borders[1] = borders[1];
            destination.m_bNoElements = this.m_bNoElements;
            destination.m_bIgnoreOpenings = this.m_bIgnoreOpenings;
        }

        #endregion

        #region BaseCatalogElement overrides

        /// <summary>
        /// Loads stored defaults only for the line and fill properties. Without a config category
        /// nothing is read and false is returned.
        /// </summary>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            if (eventArgs.ConfigCategory == null)
                return false;

            this.m_LineProps.ReadDefaults(eventArgs);
            this.m_FillProps.ReadDefaults(eventArgs);

            return true;
        }

        /// <summary>
        /// Saves defaults only for the line and fill properties. It returns false and writes
        /// nothing when no config category is given.
        /// </summary>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            if (eventArgs.ConfigCategory == null)
                return false;
            
            this.m_LineProps.WriteDefaults(eventArgs);
            this.m_FillProps.WriteDefaults(eventArgs);

            return true;
        }

        #endregion
    }
}
