using System;
using System.ComponentModel;
using System.Resources;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall.FacadeGrid;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements.Grids;


namespace Torvolio.PlugIns.ConstructionalParts.Wall.FacadeGrid
{
    /// <summary>
    /// Basiseigenschaftenseite für eine Außenwand.
    /// </summary>
    public class FacadeWallGridPropertiesPage : CyUserDialogPage
    {
        #region Members

        private IContainer components;

        private SurfaceGridControl surfaceGridControl;
        private AECMaterialSelector aecOuterMaterialSelector;
        private TextureTransformSelector outerTextureTransformSelector;
        private GroupBox grpMaterial;
        private Label lblColor;
        private ColorSelector colColor;

        #endregion

        #region Constructors

        /// <summary>
        /// Liefert eine Instanz der FacadeWallGridPropertiesPage-Klasse.
        /// </summary>
        public FacadeWallGridPropertiesPage()
            : this(false)
        {
        }

        /// <summary>
        /// Liefert eine Instanz der FacadeWallGridPropertiesPage-Klasse.
        /// </summary>
        /// <param name="preInitialize">Vorinitialisierung?</param>
        public FacadeWallGridPropertiesPage(bool preInitialize)
        {
            // With pre-initialization only size and text are loaded from resources; the controls
            // are built later in PostInitialize.
            if (preInitialize)
            {
                // Initialisierung der Dialogkomponenten
                this.preInitialized = true;
                ResourceManager resManager = new ResourceManager(typeof(FacadeWallGridPropertiesPage));
                this.preInitSize = ((System.Drawing.Size)(resManager.GetObject("$this.Size")));
                this.preInitText = resManager.GetString("$this.Text");
            }
            else
            {
                this.InitializeComponents();
            }
        }

        /// <summary>
        /// Gibt die von der Komponente verwendeten Ressourcen frei und führt optional zusätzlich die Bereinigung
        /// verwalteter und nicht verwalteter Ressourcen aus.
        /// </summary>
        /// <param name="disposing"><see langword="true" />, wenn verwaltete Ressourcen gelöscht werden sollen,
        /// andernfalls <see langword="false" />.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// OnInitDialogPage-Ereignis und Initialisierung der Dialogdaten.
        /// </summary>
        /// <param name="sender">Verursacher des Ereignisses.</param>
        /// <param name="e">Ereignisinformationen.</param>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // User interface is currently being updated.
            this.updatingDialogData = true;

            // On this early return updatingDialogData is reset and the base class is still
            // initialised.
            FacadeWallGridProperties data = this.Data as FacadeWallGridProperties;

            if (data == null)
            {
                this.updatingDialogData = false;
                base.OnInitDialogPage(sender, e);
                return;
            }

            // Von der Grid-Eigenschaften-Klasse kommen die Eigenschaften in den Controls

            this.surfaceGridControl.Props = data;

            //AEC-Material für Außenwand setzen
            if (data.Materials.Count > 0)
            {
                // Only the first material and the first texture transform are shown; the selectors
                // keep their designer state when the lists are empty.
                this.aecOuterMaterialSelector.InitializeSelection(data.Materials, 0);
            }

            //Textur für Außenwand setzen
            if (data.TextureTransformList.Count > 0)
            {
                this.outerTextureTransformSelector.TextureTransform = data.TextureTransformList[0];
            }

            // Update the user interface is done.
            this.updatingDialogData = false;

            // call base class
            base.OnInitDialogPage(sender, e);
        }


        /// <summary>
        /// Datenübertragung zwischen Daten und Dialog-Controls.
        /// </summary>
        /// <param name="updateDialogData">
        /// Gibt an in welche Richtung die Daten übertragen werden sollen,
        /// <see langword="true" /> vom Dialog zu den Daten und <see langword="false" /> von den Daten
        /// in den Dialog.
        /// </param>
        /// <returns>Ergebniscode.</returns>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Guards against re-entry while controls are being filled, since setting a control can
            // raise change events that call back here.
            if (this.updatingDialogData)
            {
                return UpdateDialogDataResult.None;
            }

            FacadeWallGridProperties data = this.Data as FacadeWallGridProperties;

            if (data == null)
            {
                return UpdateDialogDataResult.Unsuccessful;
            }

            // Stays at FailNoFurtherUpdate if an exception is logged before either branch sets a
            // result.
            UpdateDialogDataResult result = UpdateDialogDataResult.FailNoFurtherUpdate;

            this.updatingDialogData = true;

            try
            {
                if (updateDialogData)
                {
                    // The argument is the opposite of updateDialogData: false here moves control
                    // values into the grid properties.
                    this.surfaceGridControl.UpdateDialog(false);

                    data.CellColor = this.colColor.Color;

                    result = UpdateDialogDataResult.Success;
                }
                else
                {
                    this.surfaceGridControl.UpdateDialog(true);

                    this.colColor.Color = data.CellColor;

                    // Data-to-dialog reports SuccessNoFurtherUpdate, dialog-to-data reports
                    // Success.
                    result = UpdateDialogDataResult.SuccessNoFurtherUpdate;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "UpdateDialogData", ex, LoggingType.Error);
            }
            finally
            {
                // Data updating is done.
                this.updatingDialogData = false;
            }

            return result;
        }
        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Method for PreInit
        /// </summary>
        private void InitializeComponents()
        {
            //
            // Dialogkomponenten initialisieren
            //
            this.InitializeComponent();
        }

        /// <summary>
        /// Completes construction for pages created with preInitialize set to true; the base call
        /// must come first.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();

            //
            // Dialogkomponenten initialisieren
            //
            this.InitializeComponents();
        }

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung - 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            //
            // Dialogkomponenten initialisieren
            //
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FacadeWallGridPropertiesPage));
            this.surfaceGridControl = new Torvolio.CaltaRa.Elements.Grids.SurfaceGridControl();
            this.aecOuterMaterialSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            this.outerTextureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.grpMaterial = new System.Windows.Forms.GroupBox();
            this.lblColor = new System.Windows.Forms.Label();
            this.colColor = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
            ((System.ComponentModel.ISupportInitialize)(this.aecOuterMaterialSelector)).BeginInit();
            this.grpMaterial.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // surfaceGridControl
            // 
            resources.ApplyResources(this.surfaceGridControl, "surfaceGridControl");
            this.surfaceGridControl.Name = "surfaceGridControl";
            this.surfaceGridControl.Props = null;
            // 
            // aecOuterMaterialSelector
            // 
            resources.ApplyResources(this.aecOuterMaterialSelector, "aecOuterMaterialSelector");
            this.aecOuterMaterialSelector.Name = "aecOuterMaterialSelector";
            // 
            // outerTextureTransformSelector
            // 
            resources.ApplyResources(this.outerTextureTransformSelector, "outerTextureTransformSelector");
            this.outerTextureTransformSelector.Name = "outerTextureTransformSelector";
            this.outerTextureTransformSelector.TextureTransform = null;
            // 
            // grpMaterial
            // 
            this.grpMaterial.Controls.Add(this.lblColor);
            this.grpMaterial.Controls.Add(this.colColor);
            this.grpMaterial.Controls.Add(this.aecOuterMaterialSelector);
            this.grpMaterial.Controls.Add(this.outerTextureTransformSelector);
            resources.ApplyResources(this.grpMaterial, "grpMaterial");
            this.grpMaterial.Name = "grpMaterial";
            this.grpMaterial.TabStop = false;
            //
            // lblColor
            //
            resources.ApplyResources(this.lblColor, "lblColor");
            this.lblColor.Name = "lblColor";
            //
            // colColor
            //
            this.colColor.Color = System.Drawing.Color.White;
            resources.ApplyResources(this.colColor, "colColor");
            this.colColor.Name = "colColor";
            // 
            // FacadeWallGridPropertiesPage
            // 
            this.Controls.Add(this.grpMaterial);
            this.Controls.Add(this.surfaceGridControl);
            this.Name = "FacadeWallGridPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.aecOuterMaterialSelector)).EndInit();
            this.grpMaterial.ResumeLayout(false);
            this.grpMaterial.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
