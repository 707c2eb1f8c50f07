/*
 * Holds the parameters of a stair (dimensions, levels, step and board thicknesses, handrails,
 * materials and texture transforms) and moves them between the dialog defaults store, the
 * serialization stream, copies and a live 3D preview. ReadDefaults and WriteDefaults map most
 * fields to named config options, with fixed fallback values where an option is absent, and
 * rebuild or store the material list. GetObjectData and the protected constructor share one set of
 * key names. The copy constructor and CopyValuesTo both go through CopyValuesBetween, which clones
 * the polygon and handrails and copies the transforms. The preview methods keep one BaseStair
 * built from this object and redraw it into the preview scene on each change.
 */
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;


namespace Torvolio.CaltaRa.Elements.Stair
{
    #region BaseStairProperties

    #region Class BaseStairProperties
    /// <summary>
    /// Implements the dialog page, defaults and preview provider interfaces, so one instance serves
    /// as the dialog's data, its stored defaults and the source for its 3D preview.
    /// </summary>
    [Serializable()]
    public class BaseStairProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
    {
        #region Members

        /// <summary>
        /// The seven _id fields start at -1 and are filled by SetMaterial from the materials'
        /// VisuMaterialIndex, or copied by CopyMatIDsFrom. GetObjectData and CopyValuesBetween do
        /// not handle them.
        /// </summary>
        internal int _idIron1 = -1;
        internal int _idIronPlus = -1;
        internal int _idStair = -1;
        internal int _idStep = -1;
        internal int _idHandrold1 = -1;
        internal int _idHandroldPlus = -1;
        internal int _idFlightpanel = -1;
        /// <summary>
        /// These initializers are only the starting values of a new instance; ReadDefaults replaces
        /// them with stored options or with its own fallback values.
        /// </summary>
        private eStairType m_stairType = eStairType.SolidStaircase;
        private double m_stairHeight = 2.80;
        private double m_stairWidth = 0.975;
        private double m_stairLength = 3.0;
        private double m_going = 0.28;
        private double m_stepHeight = 0.18;
        private int m_stairSteps = 20;
        private double m_levelStart = 0.00;
        private double m_levelEnd = 2.80;

        private double m_stepShoulder = 0.02;
        private double m_stepThickness = 0.05;
        private double m_flightpanelThickness = 0.2;
        private double m_stringboardThickness = 0.06;
        private double m_distanceStepToStringboard = 0.05;

        /// <summary>
        /// CopyValuesBetween clones this polygon, so two copies never hold the same polygon object
        /// through that path.
        /// </summary>
        private Poly3 m_inputPolygon;
        private eStairSide m_inputMode;

        private double m_angleOnStarting;
        private double m_angleOnEnd;

        /// <summary>
        /// Each side has its own HandrailProperties object. Copies clone them, and the
        /// serialization constructor replaces them with the objects read from the stream.
        /// </summary>
        private HandrailProperties m_handrailLeft = new HandrailProperties(); // left
        private HandrailProperties m_handrailRight = new HandrailProperties(); // right

        private bool m_isWoodenStair;

        private bool m_bStairAperture = true;
        private double m_headway = 2.0;

        private double m_minDistanceToNextLanding = 0.5;
        private bool m_bLevelChangeable = false;

        /// <summary>
        /// The preview control and the stair built for it exist only at run time: GetObjectData
        /// does not write them and CopyValuesBetween does not copy them.
        /// </summary>
        private Preview.TorvolioPreview m_preview;
        private BaseStair m_baseStair;

        // Gespeicherte Transformationen.
        private readonly CyMath.Collections.Transform3DList m_trans3DList;


        /// <summary>
        /// Read with a fallback to viewDefault whenever the stream or the config lacks a value.
        /// </summary>
        private eReplacementViewType m_replacementViewType;
        #endregion

        #region BaseStairProperties Constructors / Destructor

        public BaseStairProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            // Every constructor must assign the readonly transform list. Here it starts empty, and
            // PrepareTransList later fills it with one entry per material.
            this.m_trans3DList = new CyMath.Collections.Transform3DList();

            // Asks for a single-page dialog layout for these properties.
            this.preferedPageDialog = PageDialogType.SinglePage;
        }

        /// <summary>
        /// copyconstructor
        /// </summary>
        /// <param name="source"></param>
        public BaseStairProperties(BaseStairProperties source)
            : base(source)
        {
            // The list must exist before CopyValuesBetween runs, because that method copies the
            // source's transforms into it rather than replacing it; without this line the copy
            // would hit a null list.
            this.m_trans3DList = new CyMath.Collections.Transform3DList();
            BaseStairProperties.CopyValuesBetween(this, source);
        }

        /// <summary>
        /// Ermöglicht die Serialisierung und Deserialisierung von BaseStairProperties.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected BaseStairProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // The key names here must match those written in GetObjectData.
            // SerializationInfo.GetValue throws for a missing key, so every value read outside the
            // try blocks below is required in the stream.
            this.m_trans3DList = (CyMath.Collections.Transform3DList)info.GetValue("trans3DColl", typeof(CyMath.Collections.Transform3DList));

            this.m_stairSteps = (int)info.GetValue("StairSteps", typeof(int));

            this.m_stairHeight = (double)info.GetValue("Height", typeof(double));
            this.m_stairWidth = (double)info.GetValue("Width", typeof(double));
            this.m_stairLength = (double)info.GetValue("Length", typeof(double));

            this.m_going = (double)info.GetValue("Going", typeof(double));
            this.m_stepHeight = (double)info.GetValue("StepHeight", typeof(double));
            this.m_levelStart = (double)info.GetValue("LevelStart", typeof(double));
            this.m_levelEnd = (double)info.GetValue("LevelEnd", typeof(double));

            this.m_inputPolygon = (Poly3)info.GetValue("InputPolygon", typeof(Poly3));
            this.m_inputMode = (eStairSide)info.GetValue("InputMode", typeof(eStairSide));

            this.m_stairType = (eStairType)info.GetValue("StairType", typeof(eStairType));
            this.m_stepShoulder = (double)info.GetValue("StepShoulder", typeof(double));
            this.m_stepThickness = (double)info.GetValue("StepThickness", typeof(double));
            this.m_flightpanelThickness = (double)info.GetValue("FlightpanelThickness", typeof(double));
            this.m_stringboardThickness = (double)info.GetValue("StringboardThickness", typeof(double));
            this.m_distanceStepToStringboard = (double)info.GetValue("DistanceStepToStringboard", typeof(double));

            // Wooden stair only.

            this.m_headway = (double)info.GetValue("Headway", typeof(double));
            this.m_bStairAperture = (bool)info.GetValue("StairAperture", typeof(bool));
            // The handrail objects come from the stream as stored and replace the ones created by
            // the field initializers.
            this.m_handrailLeft = (HandrailProperties)info.GetValue("HandrailLeft", typeof(HandrailProperties));
            this.m_handrailRight = (HandrailProperties)info.GetValue("HandrailRight", typeof(HandrailProperties));

            this.m_minDistanceToNextLanding = (double)info.GetValue("MinDistanceToNextLanding", typeof(double));
            // ab Version 8.3.0
            try
            {
                // For a stream without this key, GetValue throws. The catch turns that into false
                // instead of failing the whole load.
                this.m_bLevelChangeable = (bool)info.GetValue("LevelChangeable", typeof(bool));
            }
            catch
            {
                this.m_bLevelChangeable = false;
            }
            try
            {
                // Same pattern as above: a missing key yields viewDefault.
                this.m_replacementViewType =
                    (eReplacementViewType)info.GetValue("ReplacementViewType", typeof(eReplacementViewType));
            }
            catch
            {
                this.m_replacementViewType = eReplacementViewType.viewDefault;
            }
        }

        #endregion

        #region BaseStairProperties Methods

        /// <summary>
        /// Loads the stored defaults into this object and returns true. With no config category it
        /// only makes sure materials and transforms exist, then returns false.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
            {
                // Default materials are created only when the list is empty, so materials already
                // present survive a call without a category.
                if (this.Materials.Count == 0)
                {
                    CreateDefaultMaterials();
                }
                // PrepareTransList runs in both paths, so the transform list matches the material
                // count whenever this method returns.
                PrepareTransList();
                return false;
            }

            CyConfigOption option;

            // Every option follows one pattern: a present, non-null value is unboxed to the
            // field's type, otherwise a fixed fallback applies. A value stored as a different type
            // makes the cast throw InvalidCastException, and nothing here catches it.
            option = category.Options["StairType"];
            if ((option != null) && (option.Value != null))
                this.m_stairType = (eStairType)(option.Value);
            else
                this.m_stairType = eStairType.SolidStaircase;

            option = category.Options["StairHeight"];
            if ((option != null) && (option.Value != null))
                this.m_stairHeight = (double)(option.Value);
            else
                this.m_stairHeight = 2.8;

            option = category.Options["StairWidth"];
            if ((option != null) && (option.Value != null))
                this.m_stairWidth = (double)(option.Value);
            else
                this.m_stairWidth = 0.95;

            option = category.Options["StairLength"];
            if ((option != null) && (option.Value != null))
                this.m_stairLength = (double)(option.Value);
            else
                this.m_stairLength = 3.0;

            option = category.Options["Going"];
            if ((option != null) && (option.Value != null))
                this.m_going = (double)(option.Value);
            else
                this.m_going = 0.28;

            option = category.Options["StepHeight"];
            if ((option != null) && (option.Value != null))
                this.m_stepHeight = (double)(option.Value);
            else
                this.m_stepHeight = 0.18;

            // The level fallbacks are 0.0 and 2.8, the same span as the 2.8 height fallback above.
            option = category.Options["LevelStart"];
            if ((option != null) && (option.Value != null))
                this.m_levelStart = (double)(option.Value);
            else
                this.m_levelStart = 0.0;

            option = category.Options["LevelEnd"];
            if ((option != null) && (option.Value != null))
                this.m_levelEnd = (double)(option.Value);
            else
                this.m_levelEnd = 2.8;

            option = category.Options["StepShoulder"];
            if ((option != null) && (option.Value != null))
                this.m_stepShoulder = (double)(option.Value);
            else
                this.m_stepShoulder = 0.02;

            option = category.Options["StepThickness"];
            if ((option != null) && (option.Value != null))
                this.m_stepThickness = (double)(option.Value);
            else
                this.m_stepThickness = 0.025;

            option = category.Options["FlightpanelThickness"];
            if ((option != null) && (option.Value != null))
                this.m_flightpanelThickness = (double)(option.Value);
            else
                this.m_flightpanelThickness = 0.2;

            option = category.Options["StringboardThickness"];
            if ((option != null) && (option.Value != null))
                this.m_stringboardThickness = (double)(option.Value);
            else
                this.m_stringboardThickness = 0.06;

            option = category.Options["DistanceStepToStringboard"];
            if ((option != null) && (option.Value != null))
                this.m_distanceStepToStringboard = (double)(option.Value);
            else
                this.m_distanceStepToStringboard = 0.05;

            // A bool option is unboxed the same way as the doubles; without a value, the aperture
            // is switched on.
            option = category.Options["StairAperture"];
            if ((option != null) && (option.Value != null))
                this.m_bStairAperture = (bool)(option.Value);
            else
                this.m_bStairAperture = true;

            option = category.Options["Headway"];
            if ((option != null) && (option.Value != null))
                this.m_headway = (double)(option.Value);
            else
                this.m_headway = 2.0;

            option = category.Options["MinDistanceToNextLanding"];
            if ((option != null) && (option.Value != null))
                this.m_minDistanceToNextLanding = (double)(option.Value);
            else
                this.m_minDistanceToNextLanding = 0.5;

            // ab Version 8.3.0
            option = category.Options["LevelChangeable"];
            if ((option != null) && (option.Value != null))
                this.m_bLevelChangeable = (bool)(option.Value);
            else
                this.m_bLevelChangeable = false;
            option = category.Options["ReplacementViewType"];
            if ((option != null) && (option.Value != null))
                this.m_replacementViewType = (eReplacementViewType)(option.Value);
            else
                this.m_replacementViewType = eReplacementViewType.viewDefault;

            // Both handrails read from the same event arguments and therefore from the same
            // category.
            this.m_handrailLeft.ReadDefaults(eventArgs);
            this.m_handrailRight.ReadDefaults(eventArgs);

            // Existing materials have their visualization materials disposed before the list is
            // cleared. Afterwards one material is added for each eStairMaterial value, in the
            // order Enum.GetValues returns.
            if (this.Materials.Count > 0)
            {
                this.Materials.DisposeVisuMaterials();
                this.Materials.Clear();
            }
            Array arr = Enum.GetValues(typeof(eStairMaterial));
            for (int i = 0; i < arr.Length; i++)
            {
                // User materials are looked up by type description, subType and position i.
                // SetMaterial later indexes the list by casting eStairMaterial members to int, so
                // a list position must equal the numeric value of its enum member.
                AECMaterial aMat = AECManager.UserMaterials[UniqueTypeDescription, subType, i];
                if (aMat == null)
                {
                    // With no user material, the name comes from the enum member's name, so a
                    // member Steps gives aecMatStairSteps, and the database's default material for
                    // that name is created.
                    string matName = "aecMatStair" + arr.GetValue(i);
                    aMat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName(matName), false, true);
                }
                this.Materials.Add(aMat);
            }

            // Runs after the materials change, so there is one transform per newly built material.
            PrepareTransList();
            return true;
        }



        /// <summary>
        /// Writes the current values into the config category and records each material as a user
        /// material at its list index. Returns false when there is no category, otherwise the
        /// result of PersistChanges.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
            {
                return false;
            }

            CyConfigOption option;

            // The indexer is called with true as its second argument. A null option is skipped, so
            // that value is simply not stored.
            option = category.Options["StairType", true];
            if (option != null)
                option.Value = this.m_stairType;

            option = category.Options["StairHeight", true];
            if (option != null)
                option.Value = this.m_stairHeight;

            option = category.Options["StairWidth", true];
            if (option != null)
                option.Value = this.m_stairWidth;

            option = category.Options["StairLength", true];
            if (option != null)
                option.Value = this.m_stairLength;

            option = category.Options["Going", true];
            if (option != null)
                option.Value = this.m_going;

            option = category.Options["LevelStart", true];
            if (option != null)
                option.Value = this.m_levelStart;

            option = category.Options["LevelEnd", true];
            if (option != null)
                option.Value = this.m_levelEnd;

            option = category.Options["StepShoulder", true];
            if (option != null)
                option.Value = this.m_stepShoulder;

            option = category.Options["StepThickness", true];
            if (option != null)
                option.Value = this.m_stepThickness;

            option = category.Options["FlightpanelThickness", true];
            if (option != null)
                option.Value = this.m_flightpanelThickness;

            option = category.Options["StringboardThickness", true];
            if (option != null)
                option.Value = this.m_stringboardThickness;

            option = category.Options["DistanceStepToStringboard", true];
            if (option != null)
                option.Value = this.m_distanceStepToStringboard;

            option = category.Options["StairAperture", true];
            if (option != null)
                option.Value = this.m_bStairAperture;

            option = category.Options["Headway", true];
            if (option != null)
                option.Value = this.m_headway;

            option = category.Options["MinDistanceToNextLanding", true];
            if (option != null)
                option.Value = this.m_minDistanceToNextLanding;

            // ab Version 8.3.0
            option = category.Options["LevelChangeable", true];
            if (option != null)
                option.Value = this.m_bLevelChangeable;
            option = category.Options["ReplacementViewType", true];
            if (option != null)
                option.Value = this.m_replacementViewType;

            // The handrails write themselves into the same category before the materials are
            // stored.
            this.m_handrailLeft.WriteDefaults(eventArgs);
            this.m_handrailRight.WriteDefaults(eventArgs);

            for (int i = 0; i < this.Materials.Count; i++)
            {
                // Index i here pairs with the lookup by index i in ReadDefaults, so the order of
                // Materials decides which stored material each slot gets back.
                AECManager.UserMaterials.Add(
                    new AECMaterialContainerElement(this.UniqueTypeDescription, this.subType, i,
                        this.Materials[i] as AECMaterial));
            }

            // Changes are persisted once, after all options and materials are set, and that result
            // becomes the return value.
            return category.Configuration.PersistChanges();
        }


        /// <summary>
        /// Writes the base data first, then the stair values under the key names the serialization
        /// constructor reads. Renaming a key here without changing it there breaks loading.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Elementdaten werden serialisiert.
            base.GetObjectData(info, context);

            // Dynamisch, generierte Daten.

            // Transformationen werden gespeichert.
            info.AddValue("trans3DColl", this.m_trans3DList);

            // Statisch, angebenene Daten
            info.AddValue("StairSteps", this.m_stairSteps);

            info.AddValue("Height", this.m_stairHeight);
            info.AddValue("Width", this.m_stairWidth);
            info.AddValue("Length", this.m_stairLength);
            info.AddValue("Going", this.m_going);
            info.AddValue("StepHeight", this.m_stepHeight);
            info.AddValue("LevelStart", this.m_levelStart);
            info.AddValue("LevelEnd", this.m_levelEnd);

            info.AddValue("InputPolygon", this.m_inputPolygon);
            info.AddValue("InputMode", this.m_inputMode);

            info.AddValue("StairType", this.m_stairType);
            info.AddValue("StepShoulder", this.m_stepShoulder);
            info.AddValue("StepThickness", this.m_stepThickness);
            info.AddValue("FlightpanelThickness", this.m_flightpanelThickness);
            info.AddValue("StringboardThickness", this.m_stringboardThickness);
            info.AddValue("DistanceStepToStringboard", this.m_distanceStepToStringboard);

            // Wooden stair only.
            info.AddValue("Headway", this.m_headway);
            info.AddValue("StairAperture", this.m_bStairAperture);
            info.AddValue("HandrailLeft", this.m_handrailLeft);
            info.AddValue("HandrailRight", this.m_handrailRight);
            info.AddValue("MinDistanceToNextLanding", this.m_minDistanceToNextLanding);
            // These last two keys are the ones the serialization constructor reads inside try
            // blocks with fallbacks.
            info.AddValue("LevelChangeable", this.m_bLevelChangeable);
            info.AddValue("ReplacementViewType", this.m_replacementViewType);
        }


        public override object Clone()
        {
            // The copy constructor does the deep copy through CopyValuesBetween.
            return new BaseStairProperties(this);
        }


        /// <summary>
        /// Copies from second into first. Value fields are assigned directly, the input polygon and
        /// both handrails are cloned, and the transforms are copied into first's existing list.
        /// </summary>
        private static void CopyValuesBetween(BaseStairProperties first, BaseStairProperties second)
        {
            first.m_stairHeight = second.m_stairHeight;
            first.m_stairWidth = second.m_stairWidth;
            first.m_stairLength = second.m_stairLength;
            first.m_going = second.m_going;
            first.m_stepHeight = second.m_stepHeight;
            first.m_stairSteps = second.m_stairSteps;
            first.m_levelStart = second.m_levelStart;
            first.m_levelEnd = second.m_levelEnd;

            // When second has no polygon, first keeps the polygon it already had.
            if (second.m_inputPolygon != null)
                first.m_inputPolygon = second.m_inputPolygon.Clone() as Poly3;
            first.m_inputMode = second.m_inputMode;

            first.m_angleOnStarting = second.m_angleOnStarting;
            first.m_angleOnEnd = second.m_angleOnEnd;

            first.m_stairType = second.m_stairType;
            first.m_stepShoulder = second.m_stepShoulder;
            first.m_stepThickness = second.m_stepThickness;
            first.m_flightpanelThickness = second.m_flightpanelThickness;
            first.m_stringboardThickness = second.m_stringboardThickness;
            first.m_distanceStepToStringboard = second.m_distanceStepToStringboard;

            // Wooden stair only.
            first.m_headway = second.m_headway;
            first.m_bStairAperture = second.m_bStairAperture;
            // Cloning keeps the two objects from editing the same handrail settings.
            first.m_handrailLeft = second.m_handrailLeft.Clone() as HandrailProperties;
            first.m_handrailRight = second.m_handrailRight.Clone() as HandrailProperties;
            first.m_minDistanceToNextLanding = second.m_minDistanceToNextLanding;
            first.m_bLevelChangeable = second.m_bLevelChangeable;
            first.m_replacementViewType = second.m_replacementViewType;

            // Copies into first's own readonly list instead of sharing second's list, so first's
            // list must already exist.
            first.m_trans3DList.CopyValuesFrom(second.m_trans3DList);
        }

        /// <summary>
        /// Kopiert die Werte des aktuellen <see cref="BaseStairProperties"/>-Objekts in das angegebene <see cref="BaseStairProperties"/>-Objekt.
        /// </summary>
        /// <param name="destination">Der <see cref="CyDialogData"/>, in den die Werte des aktuellen <see cref="BaseStairProperties"/>-Objekts kopiert werden sollen.</param>
        /// <exception cref="T:Torvolio.CyUtil.BaseArgumentNullException">Der Wert des Parameters <paramref name="destination"/> ist <c>null</c>.</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // A null destination throws. Copying onto itself, or onto data that is not
            // BaseStairProperties, returns without changing anything, and in those cases the base
            // copy does not run either.
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }

            // Casting with as yields null for other CyDialogData types instead of throwing.
            BaseStairProperties targetdata = destination as BaseStairProperties;
            if (targetdata == null)
            {
                return;
            }

            // Base values go first, then the stair values.
            base.CopyValuesTo(destination);
            BaseStairProperties.CopyValuesBetween(targetdata, this);
        }


        #endregion

        #region BaseStairProperties Properties

        /// <summary>
        /// Gets or sets the preview control.
        /// </summary>
        public Preview.TorvolioPreview Preview3D
        {
            get
            {
                return m_preview;
            }
            set
            {
                m_preview = value;
            }
        }

        /// <summary>
        /// Returns the 3D preview object.
        /// </summary>
        public object PreviewObject
        {
            get
            {
                // Null until CreatePreviewObject or UpdatePreviewObject builds the stair.
                return this.m_baseStair;
            }
        }

        /// <summary>
        /// Create a new 3D preview.
        /// </summary>
        public void CreatePreviewObject()
        {
            // Does nothing without a preview control. The stair is built once from this object and
            // reused on later calls, and the preview's Tag points at it.
            if (m_preview != null)
            {
                if (this.m_baseStair == null)
                {
                    this.m_baseStair = new BaseStair(this);
                    m_preview.Tag = this.m_baseStair;
                }                
                // The scene is cleared before adding, so only the current visualization of the
                // stair is in it.
                m_preview.Scene.ClearScene();
                m_preview.Scene.AddObject(this.m_baseStair.CreateVisualizationObject());

                m_preview.ShowAll();
            }
        }

        /// <summary>
        /// Updates the 3D preview.
        /// </summary>
        /// <param name="eventArgs">Additional event data.</param>
        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            // Any exception during the update is logged under this method's name and swallowed, so
            // a failed preview update does not reach the caller.
            try
            {
                if (m_preview != null)
                {
                    if (this.m_baseStair == null)
                    {
                        // A new stair is built from this object, so ApplyDataToObject is called
                        // only on a stair that already exists.
                        m_baseStair = new BaseStair(this);
                        m_preview.Tag = this.m_baseStair;
                    }
                    else
                    {
                        this.m_baseStair.ApplyDataToObject(this, eventArgs);
                    }

                    m_preview.Scene.ClearScene();
                    // As in CreatePreviewObject, the scene gets a new visualization object on
                    // every update.
                    m_preview.Scene.AddObject(this.m_baseStair.CreateVisualizationObject());
                    m_preview.Refresh();
                }
            }
            catch (Exception exc)
            {
                Torvolio.PrilaZo.Logging.Log(this, "UpdatePreviewObject", exc, LoggingType.Error);
            }


        }

        /// <summary>
        /// Adds the dialog pages to the given collection. Each <see cref="ICyDialogPageProvider"/> implements this method
        /// to add its dialog pages to the current dialog.
        /// </summary>
        /// <param name="args">The dialog pages container.</param>
        /// <returns>
        /// 	<c>true</c> if the method succeeds; otherwise, <c>false</c>.
        /// </returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {

            // Wraps the arguments once, so the adding and added handlers see the same object. No
            // pages are added here directly, and the result is always true.
            AddDialogPagesEventArgs newargs = new AddDialogPagesEventArgs(args);

            this.FireAddingDialogPages(newargs);

            this.FireAddedDialogPages(newargs);

            return true;
        }
        #endregion

        #region Methods

        /// <summary>
        /// Gives one transform per material. With 7 materials and an empty list, the count differs
        /// at each i from 0 to 6, so 7 transforms are added. With 7 materials and 7 transforms,
        /// each entry i is replaced by a new Transform3D.
        /// </summary>
        private void PrepareTransList()
        {
            for (int i = 0; i < this.Materials.Count; i++)
            {
                if (m_trans3DList.Count != this.Materials.Count)
                {
                    m_trans3DList.Add(new Transform3D());
                }
                else
                {
                    this.m_trans3DList[i] = new Transform3D();
                }
            }
        }

        /// <summary>
        /// Copies the seven material ids from another instance. A null data makes the first access
        /// throw, and the catch logs that instead of passing it on.
        /// </summary>
        internal void CopyMatIDsFrom(BaseStairProperties data)
        {
            try
            {
                _idStair = data._idStair;
                _idIron1 = data._idIron1;
                _idIronPlus = data._idIronPlus;
                _idFlightpanel = data._idFlightpanel;
                _idStep = data._idStep;
                _idHandrold1 = data._idHandrold1;
                _idHandroldPlus = data._idHandroldPlus;
            }
            catch (Exception e)
            {
                Torvolio.PrilaZo.Logging.Log(this, "CopyMatIDsFrom", e, LoggingType.Error);
            }
        }

        /// <summary>
        /// Reads the visualization material index at the list positions given by casting
        /// eStairMaterial members to int. A list too short for a position throws; the catch logs
        /// it, so ids assigned before the failure keep their new values and the rest keep their old
        /// ones.
        /// </summary>
        internal void SetMaterial()
        {
            try
            {
                _idStair = this.Materials[(int)eStairMaterial.Steps].VisuMaterialIndex;
                _idIron1 = this.Materials[(int)eStairMaterial.FlightPanel].VisuMaterialIndex;
                _idIronPlus = this.Materials[(int)eStairMaterial.Handrail].VisuMaterialIndex;
                _idFlightpanel = this.Materials[(int)eStairMaterial.StringPlates].VisuMaterialIndex;
                _idStep = this.Materials[(int)eStairMaterial.StepPlates].VisuMaterialIndex;
                _idHandrold1 = this.Materials[(int)eStairMaterial.HandrailPlates].VisuMaterialIndex;
                _idHandroldPlus = this.Materials[(int)eStairMaterial.StepHandrail].VisuMaterialIndex;
            }
            catch (Exception e)
            {
                Torvolio.PrilaZo.Logging.Log(this, "SetMaterial", e, LoggingType.Error);
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Berechnet das Verhältnis 2*st + go.
        /// </summary>
        /// <returns>double</returns>
        public double GetRiseToRunRatio()
        {
            // 2 * "Steighoehe" + laenge
            return 2 * this.m_stepHeight + this.m_going;
        }

        #endregion

        #region BaseStairProperties Properties



        /// <summary>
        /// Problem bei Bodentiefe
        /// </summary>
        public double MinDistanceToNextLanding
        {
            get
            {
                return this.m_minDistanceToNextLanding;
            }
            set
            {
                this.m_minDistanceToNextLanding = value;
            }
        }

        /// <summary>
        /// siehe Eigenschaft
        /// </summary>
        public bool WoodenStair
        {
            get
            {
                return this.m_isWoodenStair;
            }
            set
            {
                this.m_isWoodenStair = value;
            }
        }



        /// <summary>
        /// Returns the held object itself, so callers editing it change this instance's handrail;
        /// the setter stores the given object without cloning it.
        /// </summary>
        public HandrailProperties HandrailLeft
        {
            get
            {
                return this.m_handrailLeft;
            }
            set
            {
                this.m_handrailLeft = value;
            }
        }

        /// <summary>
        /// Propertie
        /// </summary>
        public HandrailProperties HandrailRight
        {
            // Like HandrailLeft, this hands over and stores the object itself.
            get
            {
                return this.m_handrailRight;
            }
            set
            {
                this.m_handrailRight = value;
            }
        }


        /// <summary>
        /// Gets or sets a value indicating if the treppe has an aperture.
        /// </summary>
        public bool StairAperture
        {
            get
            {
                return this.m_bStairAperture;
            }
            set
            {
                this.m_bStairAperture = value;
            }
        }

        /// <summary>
        /// Propertie
        /// </summary>
        public double Headway
        {
            get
            {
                return this.m_headway;
            }
            set
            {
                this.m_headway = value;
            }
        }

        /// <summary>
        /// Gets or sets the type of the stair.
        /// </summary>
        public eStairType StairType
        {
            get
            {
                return this.m_stairType;
            }
            set
            {
                this.m_stairType = value;
            }
        }

        /// <summary>
        /// Gets or sets the height of the stair.
        /// </summary>
        public double StairHeight
        {
            get
            {
                return this.m_stairHeight;
            }
            set
            {
                this.m_stairHeight = value;
            }
        }

        /// <summary>
        /// Gets or sets the width of the stair.
        /// </summary>
        public double StairWidth
        {
            get
            {
                return this.m_stairWidth;
            }
            set
            {
                this.m_stairWidth = value;
            }
        }

        /// <summary>
        /// Gets or sets the length of the stair.
        /// </summary>
        public double StairLength
        {
            get
            {
                return this.m_stairLength;
            }
            set
            {
                this.m_stairLength = value;
            }
        }

        /// <summary>
        /// Gets or sets the going of the stair.
        /// </summary>
        public double Going
        {
            get
            {
                return this.m_going;
            }
            set
            {
                this.m_going = value;
            }
        }

        /// <summary>
        /// Gets or sets the step height.
        /// </summary>
        public double StepHeight
        {
            get
            {
                return this.m_stepHeight;
            }
            set
            {
                this.m_stepHeight = value;
            }
        }

        /// <summary>
        /// Gets or sets the step shoulder.
        /// </summary>
        public double StepShoulder
        {
            get
            {
                return this.m_stepShoulder;
            }
            set
            {
                this.m_stepShoulder = value;
            }
        }

        /// <summary>
        /// Gets or sets the step thickness.
        /// </summary>
        public double StepThickness
        {
            get
            {
                return this.m_stepThickness;
            }
            set
            {
                this.m_stepThickness = value;
            }
        }

        /// <summary>
        /// Gets or sets the flight panel thickness.
        /// </summary>
        public double FlightpanelThickness
        {
            get
            {
                return this.m_flightpanelThickness;
            }
            set
            {
                this.m_flightpanelThickness = value;
            }
        }

        /// <summary>
        /// Gets or sets the string board thickness.
        /// </summary>
        public double StringboardThickness
        {
            get
            {
                return this.m_stringboardThickness;
            }
            set
            {
                this.m_stringboardThickness = value;
            }
        }

        /// <summary>
        /// Gets or sets the distance between step and string board.
        /// </summary>
        public double DistanceStepToStringboard
        {
            get
            {
                return this.m_distanceStepToStringboard;
            }
            set
            {
                this.m_distanceStepToStringboard = value;
            }
        }

        /// <summary>
        /// Gets or sets the steps.
        /// </summary>
        public int StairSteps
        {
            get
            {
                return this.m_stairSteps;
            }
            set
            {
                this.m_stairSteps = value;
            }
        }

        /// <summary>
        /// Gets or sets the starting level of the stair.
        /// </summary>
        public double LevelStart
        {
            get
            {
                return this.m_levelStart;
            }
            set
            {
                this.m_levelStart = value;
            }
        }

        /// <summary>
        /// Gets or sets the end level of the stair.
        /// </summary>
        public double LevelEnd
        {
            get
            {
                return this.m_levelEnd;
            }
            set
            {
                this.m_levelEnd = value;
            }
        }

        /// <summary>
        /// Gets or sets the input polygon.
        /// </summary>
        public Poly3 InputPolygon
        {
            // The getter and setter pass the instance itself; only CopyValuesBetween clones it.
            get
            {
                return this.m_inputPolygon;
            }
            set
            {
                this.m_inputPolygon = value;
            }
        }

        /// <summary>
        /// Gets or sets the input mode.
        /// </summary>
        public eStairSide InputMode
        {
            get
            {
                return this.m_inputMode;
            }
            set
            {
                this.m_inputMode = value;
            }
        }

        /// <summary>
        /// Gets or sets the angle on starting.
        /// </summary>
        public double AngleOnStarting
        {
            get
            {
                return this.m_angleOnStarting;
            }
            set
            {
                this.m_angleOnStarting = value;
            }
        }

        /// <summary>
        /// Gets or sets the angle on end.
        /// </summary>
        public double AngleOnEnd
        {
            get
            {
                return this.m_angleOnEnd;
            }
            set
            {
                this.m_angleOnEnd = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the level is changeable.
        /// </summary>
        public bool LevelChangeable
        {
            // Stays false when neither the stream nor the config holds a value.
            get
            {
                return this.m_bLevelChangeable;
            }
            set
            {
                this.m_bLevelChangeable = value;
            }
        }

        /// <summary>
        /// Gets or sets the type of the replacement view.
        /// </summary>
        /// <value>The type of the replacement view.</value>
        public eReplacementViewType ReplacementViewType
        {
            // Falls back to viewDefault when neither the stream nor the config holds a value.
            get
            {
                return this.m_replacementViewType;
            }
            set
            {
                this.m_replacementViewType = value;
            }
        }
        #endregion

        #region Other

        /// <summary>
        /// Resets the materials.
        /// </summary>
        public override void CreateDefaultMaterials()
        {
            // Disposes the visualization materials of existing entries before clearing, then adds
            // one database default material for each eStairMaterial value. Unlike ReadDefaults, it
            // does not consult user materials.
            if (this.Materials.Count > 0)
            {
                this.Materials.DisposeVisuMaterials();
                this.Materials.Clear();
            }
            foreach (object obj in Enum.GetValues(typeof(eStairMaterial)))
            {
                // The member's name fills the placeholder, so a member FlightPanel gives
                // aecMatStairFlightPanel.
                string divisionMatName = string.Format("aecMatStair{0}", obj);
                AECMaterial aMat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName(divisionMatName), false, true);
                this.Materials.Add(aMat);
            }
        }

        /// <summary>
        /// Gets the trans3 D list.
        /// </summary>
        /// <value>The trans3 D list.</value>
        public override Torvolio.CyMath.Collections.Transform3DList TextureTransformList
        { 
            // Returns the live list, not a copy, so changes made by callers alter the transforms
            // that GetObjectData saves and that PrepareTransList resets.
            get 
            {
                return this.m_trans3DList;
            }
        }

        #endregion
        #endregion
    }
    #endregion
}
