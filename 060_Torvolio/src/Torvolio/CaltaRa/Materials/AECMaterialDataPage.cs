/*
 * Shows one AECMaterialData record as a group of labelled text and numeric editors, and copies
 * values between those controls and the record. A constructor either builds the controls at once
 * or, when pre-initialized, only reads the page size and caption from resources. In that case the
 * controls are created by a later PostInitialize call. UpdateDialogData moves fifteen values in
 * one direction per call and uses the inherited updatingDialogData flag to refuse nested calls.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.CaltaRa.Materials
{
    /// <summary>
    ///     Dataview page for AECMaterialData
    /// </summary>
    public class AECMaterialDataPage : CyUserDialogPage
    {
        #region Fields
        /// <summary>
        /// Container for every label and editor on the page. InitializeComponent adds them all to
        /// it, applies its resources, and then adds it to the page itself.
        /// </summary>
        private UltraGroupBox groupCommon;
        private Label lblName;
        private UltraTextEditor edtName;
        private Torvolio.CyGUI.Controls.NumericEditor numWeightDensity;
        private Label lblWeightDensity;
        private Label lblRawDensity;
        private Torvolio.CyGUI.Controls.NumericEditor numRawDensity;
        private UltraTextEditor edtToken;
        private Label lblToken;
        private Torvolio.CyGUI.Controls.NumericEditor numThermalConductivity;
        private Label lblThermalConductivity;
        private Torvolio.CyGUI.Controls.NumericEditor numSpecificThermalCapacity;
        private Label lblSpecificThermalCapacity;
        private Torvolio.CyGUI.Controls.NumericEditor numDiffusionResistanceMax;
        private Torvolio.CyGUI.Controls.NumericEditor numDiffusionResistanceMin;
        private Label lblDiffusionResistanceMax;
        private Label lblDiffusionResistanceMin;
        private Label lblTensileStrength;
        private Torvolio.CyGUI.Controls.NumericEditor numTensileStrength;
        private Torvolio.CyGUI.Controls.NumericEditor numShearModulus;
        private Torvolio.CyGUI.Controls.NumericEditor numElasticModulus;
        private Torvolio.CyGUI.Controls.NumericEditor numYieldPoint;
        private Torvolio.CyGUI.Controls.NumericEditor numCompressiveStrength;
        private Label lblCompressiveStrength;
        private Label lblYieldPoint;
        private Label lblElasticModulus;
        private Label lblShearModulus;
        private Torvolio.CyGUI.Controls.NumericEditor numTemperatureStrainRatio;
        private Torvolio.CyGUI.Controls.NumericEditor numPoissonRatio;
        private Label lblTemperatureStrainRatio;
        private Label lblPoissonRatio;

        private IContainer components = null;
        #endregion

        #region Constructors
        /// <summary>
        ///     Standard constructor
        /// </summary>
        public AECMaterialDataPage()
            : this(false)
        {
            // PostInitialize, called by this(false), creates the controls.
        }

        ///<summary>
        ///     Creates a new dataview page.
        ///</summary>
        ///<param name="preInitialize">Determiens wether to preinitialize or not.</param>
        public AECMaterialDataPage(bool preInitialize)
        {
            // When pre-initializing, no controls are created, so every control field stays null.
            // UpdateDialogData must not run until PostInitialize has been called.
            if (preInitialize)
            {
                preInitialized = true;
                // The same resource set that InitializeComponent applies under the "$this" key.
                // Reading only the size and text lets the page report its dimensions and caption
                // before any control exists.
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AECMaterialDataPage));
                preInitSize = (Size)resources.GetObject("$this.Size");
                preInitText = resources.GetString("$this.Text");
            }
            else
            {
                // The non-preinitialized path builds the controls immediately, which is the path
                // the parameterless constructor takes.
                PostInitialize();
            }
        }
        #endregion
        
        #region Destructors
        /// <summary>
        ///     Destruktor von AECMaterialDataPage
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // The components container is disposed only on an explicit dispose, and only when it
            // is non-null. The base class is disposed in both cases.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Methods
        /// <summary>
        ///     Creates the controls of a pre-initialized page.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();

            // Creates and lays out every control and assigns the control fields. It must finish
            // before any UpdateDialogData call reads or writes them.
            InitializeComponent();
        }

        /// <summary>
        /// Returns None for a nested call and Error when Data is not an AECMaterialData. It returns
        /// Updated after copying controls into the record, or Set after copying the record into the
        /// controls.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A call that arrives while a transfer is running returns None and leaves both the
            // record and the controls untouched.
            if (updatingDialogData) return UpdateDialogDataResult.None;
            // The as cast yields null both when Data is null and when it holds another type, so
            // both cases return Error.
            var dialogData = Data as AECMaterialData;
            if (dialogData == null) return UpdateDialogDataResult.Error;

            // The flag is raised only after both checks pass, so the early returns never leave it
            // set.
            updatingDialogData = true;
            UpdateDialogDataResult retVal;
            // True copies the controls into the record: the two text editors first, then the
            // thirteen numeric editors' Value properties, each into the record property of the
            // same name.
            if (updateDialogData)
            {
                dialogData.Name = edtName.Text;
                dialogData.Token = edtToken.Text;
                dialogData.RawDensity = numRawDensity.Value;
                dialogData.WeightDensity = numWeightDensity.Value;
                dialogData.ThermalConductivity = numThermalConductivity.Value;
                dialogData.SpecificThermalCapacity = numSpecificThermalCapacity.Value;
                dialogData.DiffusionResistanceMin = numDiffusionResistanceMin.Value;
                dialogData.DiffusionResistanceMax = numDiffusionResistanceMax.Value;
                dialogData.CompressiveStrength = numCompressiveStrength.Value;
                dialogData.TensileStrength = numTensileStrength.Value;
                dialogData.YieldPoint = numYieldPoint.Value;
                dialogData.ElasticModulus = numElasticModulus.Value;
                dialogData.ShearModulus = numShearModulus.Value;
                dialogData.PoissonRatio = numPoissonRatio.Value;
                dialogData.TemperatureStrainRatio = numTemperatureStrainRatio.Value;
                retVal = UpdateDialogDataResult.Updated;
            }
            else
            {
                // False copies the record into the controls in the same field order, for example
                // to refresh the editors after Data has been replaced.
                edtName.Text = dialogData.Name;
                edtToken.Text = dialogData.Token;
                numRawDensity.Value = dialogData.RawDensity;
                numWeightDensity.Value = dialogData.WeightDensity;
                numThermalConductivity.Value = dialogData.ThermalConductivity;
                numSpecificThermalCapacity.Value = dialogData.SpecificThermalCapacity;
                numDiffusionResistanceMin.Value = dialogData.DiffusionResistanceMin;
                numDiffusionResistanceMax.Value = dialogData.DiffusionResistanceMax;
                numCompressiveStrength.Value = dialogData.CompressiveStrength;
                numTensileStrength.Value = dialogData.TensileStrength;
                numYieldPoint.Value = dialogData.YieldPoint;
                numElasticModulus.Value = dialogData.ElasticModulus;
                numShearModulus.Value = dialogData.ShearModulus;
                numPoissonRatio.Value = dialogData.PoissonRatio;
                numTemperatureStrainRatio.Value = dialogData.TemperatureStrainRatio;
                retVal = UpdateDialogDataResult.Set;
            }
            // The flag is cleared only on the normal path, after all fifteen assignments in the
            // chosen direction have completed.
            updatingDialogData = false;
            return retVal;
        }
        #endregion

        #region Windows-generierter Code
        /// <summary>
        ///     Benötigte Methode für die Designerunterstützung 
        ///     Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AECMaterialDataPage));
            this.groupCommon = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblTemperatureStrainRatio = new System.Windows.Forms.Label();
            this.lblPoissonRatio = new System.Windows.Forms.Label();
            this.numTemperatureStrainRatio = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numPoissonRatio = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblShearModulus = new System.Windows.Forms.Label();
            this.lblElasticModulus = new System.Windows.Forms.Label();
            this.lblYieldPoint = new System.Windows.Forms.Label();
            this.lblTensileStrength = new System.Windows.Forms.Label();
            this.lblCompressiveStrength = new System.Windows.Forms.Label();
            this.lblDiffusionResistanceMax = new System.Windows.Forms.Label();
            this.lblDiffusionResistanceMin = new System.Windows.Forms.Label();
            this.lblSpecificThermalCapacity = new System.Windows.Forms.Label();
            this.numShearModulus = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numElasticModulus = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numYieldPoint = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numTensileStrength = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numCompressiveStrength = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numDiffusionResistanceMax = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numDiffusionResistanceMin = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numSpecificThermalCapacity = new Torvolio.CyGUI.Controls.NumericEditor();
            this.edtToken = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.lblToken = new System.Windows.Forms.Label();
            this.numThermalConductivity = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblThermalConductivity = new System.Windows.Forms.Label();
            this.numWeightDensity = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblWeightDensity = new System.Windows.Forms.Label();
            this.lblRawDensity = new System.Windows.Forms.Label();
            this.numRawDensity = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblName = new System.Windows.Forms.Label();
            this.edtName = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            ((System.ComponentModel.ISupportInitialize)(this.groupCommon)).BeginInit();
            this.groupCommon.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numTemperatureStrainRatio)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numPoissonRatio)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numShearModulus)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numElasticModulus)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numYieldPoint)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTensileStrength)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCompressiveStrength)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDiffusionResistanceMax)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDiffusionResistanceMin)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSpecificThermalCapacity)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtToken)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numThermalConductivity)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWeightDensity)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRawDensity)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // groupCommon
            // 
            this.groupCommon.Controls.Add(this.lblTemperatureStrainRatio);
            this.groupCommon.Controls.Add(this.lblPoissonRatio);
            this.groupCommon.Controls.Add(this.numTemperatureStrainRatio);
            this.groupCommon.Controls.Add(this.numPoissonRatio);
            this.groupCommon.Controls.Add(this.lblShearModulus);
            this.groupCommon.Controls.Add(this.lblElasticModulus);
            this.groupCommon.Controls.Add(this.lblYieldPoint);
            this.groupCommon.Controls.Add(this.lblTensileStrength);
            this.groupCommon.Controls.Add(this.lblCompressiveStrength);
            this.groupCommon.Controls.Add(this.lblDiffusionResistanceMax);
            this.groupCommon.Controls.Add(this.lblDiffusionResistanceMin);
            this.groupCommon.Controls.Add(this.lblSpecificThermalCapacity);
            this.groupCommon.Controls.Add(this.numShearModulus);
            this.groupCommon.Controls.Add(this.numElasticModulus);
            this.groupCommon.Controls.Add(this.numYieldPoint);
            this.groupCommon.Controls.Add(this.numTensileStrength);
            this.groupCommon.Controls.Add(this.numCompressiveStrength);
            this.groupCommon.Controls.Add(this.numDiffusionResistanceMax);
            this.groupCommon.Controls.Add(this.numDiffusionResistanceMin);
            this.groupCommon.Controls.Add(this.numSpecificThermalCapacity);
            this.groupCommon.Controls.Add(this.edtToken);
            this.groupCommon.Controls.Add(this.lblToken);
            this.groupCommon.Controls.Add(this.numThermalConductivity);
            this.groupCommon.Controls.Add(this.lblThermalConductivity);
            this.groupCommon.Controls.Add(this.numWeightDensity);
            this.groupCommon.Controls.Add(this.lblWeightDensity);
            this.groupCommon.Controls.Add(this.lblRawDensity);
            this.groupCommon.Controls.Add(this.numRawDensity);
            this.groupCommon.Controls.Add(this.lblName);
            this.groupCommon.Controls.Add(this.edtName);
            resources.ApplyResources(this.groupCommon, "groupCommon");
            this.groupCommon.Name = "groupCommon";
            // 
            // lblTemperatureStrainRatio
            // 
            resources.ApplyResources(this.lblTemperatureStrainRatio, "lblTemperatureStrainRatio");
            this.lblTemperatureStrainRatio.Name = "lblTemperatureStrainRatio";
            // 
            // lblPoissonRatio
            // 
            resources.ApplyResources(this.lblPoissonRatio, "lblPoissonRatio");
            this.lblPoissonRatio.Name = "lblPoissonRatio";
            // 
            // numTemperatureStrainRatio
            // 
            this.numTemperatureStrainRatio.BackColor = System.Drawing.Color.Transparent;
            this.numTemperatureStrainRatio.LabelVisibility = Torvolio.CyGUI.Controls.LabelVisibility.Inner;
            this.numTemperatureStrainRatio.LabelWidth = 48;
            resources.ApplyResources(this.numTemperatureStrainRatio, "numTemperatureStrainRatio");
            this.numTemperatureStrainRatio.MaxValue = 100000D;
            this.numTemperatureStrainRatio.Name = "numTemperatureStrainRatio";
            this.numTemperatureStrainRatio.ValueType = Torvolio.CyGUI.Controls.NumericValueType.FloatingPort;
            // 
            // numPoissonRatio
            // 
            this.numPoissonRatio.BackColor = System.Drawing.Color.Transparent;
            this.numPoissonRatio.LabelVisibility = Torvolio.CyGUI.Controls.LabelVisibility.Inner;
            this.numPoissonRatio.LabelWidth = 48;
            resources.ApplyResources(this.numPoissonRatio, "numPoissonRatio");
            this.numPoissonRatio.MaxValue = 100000D;
            this.numPoissonRatio.Name = "numPoissonRatio";
            this.numPoissonRatio.ValueType = Torvolio.CyGUI.Controls.NumericValueType.FloatingPort;
            // 
            // lblShearModulus
            // 
            resources.ApplyResources(this.lblShearModulus, "lblShearModulus");
            this.lblShearModulus.Name = "lblShearModulus";
            // 
            // lblElasticModulus
            // 
            resources.ApplyResources(this.lblElasticModulus, "lblElasticModulus");
            this.lblElasticModulus.Name = "lblElasticModulus";
            // 
            // lblYieldPoint
            // 
            resources.ApplyResources(this.lblYieldPoint, "lblYieldPoint");
            this.lblYieldPoint.Name = "lblYieldPoint";
            // 
            // lblTensileStrength
            // 
            resources.ApplyResources(this.lblTensileStrength, "lblTensileStrength");
            this.lblTensileStrength.Name = "lblTensileStrength";
            // 
            // lblCompressiveStrength
            // 
            resources.ApplyResources(this.lblCompressiveStrength, "lblCompressiveStrength");
            this.lblCompressiveStrength.Name = "lblCompressiveStrength";
            // 
            // lblDiffusionResistanceMax
            // 
            resources.ApplyResources(this.lblDiffusionResistanceMax, "lblDiffusionResistanceMax");
            this.lblDiffusionResistanceMax.Name = "lblDiffusionResistanceMax";
            // 
            // lblDiffusionResistanceMin
            // 
            resources.ApplyResources(this.lblDiffusionResistanceMin, "lblDiffusionResistanceMin");
            this.lblDiffusionResistanceMin.Name = "lblDiffusionResistanceMin";
            // 
            // lblSpecificThermalCapacity
            // 
            resources.ApplyResources(this.lblSpecificThermalCapacity, "lblSpecificThermalCapacity");
            this.lblSpecificThermalCapacity.Name = "lblSpecificThermalCapacity";
            // 
            // numShearModulus
            // 
            this.numShearModulus.BackColor = System.Drawing.Color.Transparent;
            this.numShearModulus.LabelWidth = 48;
            resources.ApplyResources(this.numShearModulus, "numShearModulus");
            this.numShearModulus.MaxValue = 100000D;
            this.numShearModulus.Name = "numShearModulus";
            this.numShearModulus.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Stress;
            // 
            // numElasticModulus
            // 
            this.numElasticModulus.BackColor = System.Drawing.Color.Transparent;
            this.numElasticModulus.LabelWidth = 48;
            resources.ApplyResources(this.numElasticModulus, "numElasticModulus");
            this.numElasticModulus.MaxValue = 100000D;
            this.numElasticModulus.Name = "numElasticModulus";
            this.numElasticModulus.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Stress;
            // 
            // numYieldPoint
            // 
            this.numYieldPoint.BackColor = System.Drawing.Color.Transparent;
            this.numYieldPoint.LabelWidth = 48;
            resources.ApplyResources(this.numYieldPoint, "numYieldPoint");
            this.numYieldPoint.MaxValue = 100000D;
            this.numYieldPoint.Name = "numYieldPoint";
            this.numYieldPoint.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Stress;
            // 
            // numTensileStrength
            // 
            this.numTensileStrength.BackColor = System.Drawing.Color.Transparent;
            this.numTensileStrength.LabelWidth = 48;
            resources.ApplyResources(this.numTensileStrength, "numTensileStrength");
            this.numTensileStrength.MaxValue = 100000D;
            this.numTensileStrength.Name = "numTensileStrength";
            this.numTensileStrength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Stress;
            // 
            // numCompressiveStrength
            // 
            this.numCompressiveStrength.BackColor = System.Drawing.Color.Transparent;
            this.numCompressiveStrength.LabelWidth = 48;
            resources.ApplyResources(this.numCompressiveStrength, "numCompressiveStrength");
            this.numCompressiveStrength.MaxValue = 100000D;
            this.numCompressiveStrength.Name = "numCompressiveStrength";
            this.numCompressiveStrength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Stress;
            // 
            // numDiffusionResistanceMax
            // 
            this.numDiffusionResistanceMax.BackColor = System.Drawing.Color.Transparent;
            this.numDiffusionResistanceMax.LabelVisibility = Torvolio.CyGUI.Controls.LabelVisibility.Inner;
            this.numDiffusionResistanceMax.LabelWidth = 48;
            resources.ApplyResources(this.numDiffusionResistanceMax, "numDiffusionResistanceMax");
            this.numDiffusionResistanceMax.MaxValue = 100000D;
            this.numDiffusionResistanceMax.Name = "numDiffusionResistanceMax";
            // 
            // numDiffusionResistanceMin
            // 
            this.numDiffusionResistanceMin.BackColor = System.Drawing.Color.Transparent;
            this.numDiffusionResistanceMin.LabelVisibility = Torvolio.CyGUI.Controls.LabelVisibility.Inner;
            this.numDiffusionResistanceMin.LabelWidth = 48;
            resources.ApplyResources(this.numDiffusionResistanceMin, "numDiffusionResistanceMin");
            this.numDiffusionResistanceMin.MaxValue = 100000D;
            this.numDiffusionResistanceMin.Name = "numDiffusionResistanceMin";
            // 
            // numSpecificThermalCapacity
            // 
            this.numSpecificThermalCapacity.BackColor = System.Drawing.Color.Transparent;
            this.numSpecificThermalCapacity.LabelWidth = 48;
            resources.ApplyResources(this.numSpecificThermalCapacity, "numSpecificThermalCapacity");
            this.numSpecificThermalCapacity.MaxValue = 100000D;
            this.numSpecificThermalCapacity.Name = "numSpecificThermalCapacity";
            this.numSpecificThermalCapacity.ValueType = Torvolio.CyGUI.Controls.NumericValueType.SpecificHeat;
            // 
            // edtToken
            // 
            resources.ApplyResources(this.edtToken, "edtToken");
            this.edtToken.Name = "edtToken";
            // 
            // lblToken
            // 
            resources.ApplyResources(this.lblToken, "lblToken");
            this.lblToken.Name = "lblToken";
            // 
            // numThermalConductivity
            // 
            this.numThermalConductivity.BackColor = System.Drawing.Color.Transparent;
            this.numThermalConductivity.LabelWidth = 48;
            resources.ApplyResources(this.numThermalConductivity, "numThermalConductivity");
            this.numThermalConductivity.MaxValue = 100000D;
            this.numThermalConductivity.Name = "numThermalConductivity";
            this.numThermalConductivity.ValueType = Torvolio.CyGUI.Controls.NumericValueType.ThermalConductivity;
            // 
            // lblThermalConductivity
            // 
            resources.ApplyResources(this.lblThermalConductivity, "lblThermalConductivity");
            this.lblThermalConductivity.Name = "lblThermalConductivity";
            // 
            // numWeightDensity
            // 
            this.numWeightDensity.BackColor = System.Drawing.Color.Transparent;
            this.numWeightDensity.LabelWidth = 48;
            resources.ApplyResources(this.numWeightDensity, "numWeightDensity");
            this.numWeightDensity.MaxValue = 100000D;
            this.numWeightDensity.Name = "numWeightDensity";
            this.numWeightDensity.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DynamicViscosity;
            // 
            // lblWeightDensity
            // 
            resources.ApplyResources(this.lblWeightDensity, "lblWeightDensity");
            this.lblWeightDensity.Name = "lblWeightDensity";
            // 
            // lblRawDensity
            // 
            resources.ApplyResources(this.lblRawDensity, "lblRawDensity");
            this.lblRawDensity.Name = "lblRawDensity";
            // 
            // numRawDensity
            // 
            this.numRawDensity.BackColor = System.Drawing.Color.Transparent;
            this.numRawDensity.LabelWidth = 48;
            resources.ApplyResources(this.numRawDensity, "numRawDensity");
            this.numRawDensity.MaxValue = 100000D;
            this.numRawDensity.Name = "numRawDensity";
            this.numRawDensity.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Density;
            // 
            // lblName
            // 
            resources.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";
            // 
            // edtName
            // 
            resources.ApplyResources(this.edtName, "edtName");
            this.edtName.Name = "edtName";
            // 
            // AECMaterialDataPage
            // 
            this.Controls.Add(this.groupCommon);
            this.Name = "AECMaterialDataPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.groupCommon)).EndInit();
            this.groupCommon.ResumeLayout(false);
            this.groupCommon.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numTemperatureStrainRatio)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numPoissonRatio)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numShearModulus)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numElasticModulus)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numYieldPoint)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTensileStrength)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCompressiveStrength)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDiffusionResistanceMax)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDiffusionResistanceMin)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSpecificThermalCapacity)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtToken)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numThermalConductivity)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWeightDensity)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRawDensity)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
