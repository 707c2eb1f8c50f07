/*
 * A settings dialog page with a checkable type list in a group box and three buttons that check
 * all entries, clear them or invert them. When built with preInitialize set to true, it only loads
 * its size and caption from its resources and marks itself pre-initialized. Its controls are
 * created later, when PostInitialize runs. On page initialization the list's selection is taken
 * from the data object if that object is a ToolSettings. UpdateDialogData reports a result only
 * for such data.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Resources;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Windows.Forms;

namespace Torvolio.CyCore.Settings {
    /// <exclude/>
    public class HtmlHelpSettingsPage : CyUserDialogPage 
    {
        #region private vars ---------------------------------------------------
        /// <summary>
        /// Group box that holds the hint label, the type list and the three selection buttons, so
        /// they are laid out together from the resources.
        /// </summary>
        private UltraGroupBox grpShowToolOptionsControl;

        private Button btnSelectAll;

        private Button btnInvertSelection;

        private Button btnSelectNothing;

        /// <summary>
        /// Checkable list whose TypeSelection is filled from ToolSettings.ToolsWithOptionsControl
        /// in OnInitDialogPage. All three button handlers act on it.
        /// </summary>
        private CheckableTypeListBox optionsControlTools;

        private Label lblHint;

        /// <summary>
        /// Erforderlich für die Designerunterstützung.
        /// </summary>
        private readonly System.ComponentModel.IContainer components;
        #endregion

        #region -> constructor/destructor: -----------------------------------------
        /// <summary>
        /// Parameterloser Konstruktor der Klasse HtmlHelpSettingsPage.
        /// </summary>
        public HtmlHelpSettingsPage() : this(false)
        {
        }

        /// <summary>
        /// Konstruktor der Klasse HtmlHelpSettingsPage.
        /// </summary>
        /// <param name="preInitialize">
        /// Übergabewert für die Einstellungsseite, ob sie nur initialisiert
        /// oder bereits für die Anzeige vorbereitet werden soll.
        /// </param>
        public HtmlHelpSettingsPage(bool preInitialize)
        {
        if (preInitialize)
        {
          // The pre-initialized path stops before InitializeComponent, so no child controls exist
          // yet. Only the size and caption read from the resources are kept in the base fields.
          base.preInitialized = true;

          System.Resources.ResourceManager resources = 
            new System.Resources.ResourceManager(typeof(HtmlHelpSettingsPage));
          // Reads the page size and title stored under the "$this" prefix. This is the same prefix
          // InitializeComponent later passes to ApplyResources.
          this.preInitSize = (Size)resources.GetObject("$this.Size");
          this.preInitText = resources.GetString("$this.Text");
            return;
        }

        // Diese Aufrufe sind für den Windows Form-Designer erforderlich.
        InitializeComponent();
        }

        /// <summary>
        /// Bereinigen aller verwendeten Ressourcen.
        /// </summary>
        /// <param name="disposing">
        /// True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region public methods: ------------------------------------------------
        /// <summary>
        /// Initializes the components of the page after the base class 
        /// has been post initialized.
        /// </summary>
        public override void PostInitialize()
        {
            // The base class runs first. InitializeComponent then builds the controls that the
            // pre-initialized constructor skipped.
            base.PostInitialize();

            // if PostInitialize is called, this is not a preInitialized class:
            this.InitializeComponent();
        }
        #endregion

        #region -> private methods: ------------------------------------------------
        #region -> events: ---------------------------------------------------
        /// <summary>
        /// Handler für btnSelectAll.
        /// </summary>
        private void btnSelectAll_Click(object sender, EventArgs e)
        {
            this.optionsControlTools.SelectAll();
        }

        /// <summary>
        /// Handler für btnSelectNothing.
        /// </summary>
        private void btnSelectNothing_Click(object sender, EventArgs e)
        {
            this.optionsControlTools.SelectNone();
        }

        /// <summary>
        /// Handler für btnInvertSelection.
        /// </summary>
        private void btnInvertSelection_Click(object sender, EventArgs e)
        {
            this.optionsControlTools.SelectionInvert();
        }
        #endregion
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Reentrancy guard. A nested call made while an update is running returns None at
            // once.
            if (this.updatingDialogData)
            {              
                return UpdateDialogDataResult.None;
            }

            // Any data object that is not a ToolSettings, null included, is reported as Skipped,
            // and the flag is left unchanged.
            if ((this.Data as ToolSettings) == null)
            {
                return UpdateDialogDataResult.Skipped;
            }

            this.updatingDialogData = true;

            UpdateDialogDataResult result;
            // A true argument is reported as Retrieved and a false one as Transferred. The flag is
            // cleared again before returning.
            if (updateDialogData)
            {
                result = UpdateDialogDataResult.Retrieved;
            }
            else
            {
                result = UpdateDialogDataResult.Transferred;
            }
            
            this.updatingDialogData = false;

            return result;
        }
        #region -> event redirector methods: ---------------------------------------
        /// <summary>
        /// Wird beim Initialisieren der Seite aufgerufen, um die
        /// Seite mit den Werten des Datenobjektes zu initialisieren.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            ToolSettings selectedLayer = this.Data as ToolSettings;
            if(selectedLayer != null)
            {
                // The list's selection must be set before base.OnInitDialogPage, so that the base
                // class syncs the display with the loaded values.
                this.optionsControlTools.TypeSelection = selectedLayer.ToolsWithOptionsControl;
            }
            // let the base class continue and sync the display
            base.OnInitDialogPage(sender, e);
        }
        #endregion
        
        #region -> form helper methods: --------------------------------------------
        #region -> Windows Form Designer generated code: ---------------------
        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof (HtmlHelpSettingsPage));
            this.grpShowToolOptionsControl = new Infragistics.Win.Misc.UltraGroupBox();
            this.optionsControlTools = new CheckableTypeListBox();
            this.btnSelectNothing = new Button();
            this.btnInvertSelection = new Button();
            this.btnSelectAll = new Button();
            this.lblHint = new Label();
            ((System.ComponentModel.ISupportInitialize)(this.grpShowToolOptionsControl)).BeginInit();
            this.grpShowToolOptionsControl.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpShowToolOptionsControl
            // 
            this.grpShowToolOptionsControl.Controls.Add(this.lblHint);
            this.grpShowToolOptionsControl.Controls.Add(this.optionsControlTools);
            this.grpShowToolOptionsControl.Controls.Add(this.btnSelectNothing);
            this.grpShowToolOptionsControl.Controls.Add(this.btnInvertSelection);
            this.grpShowToolOptionsControl.Controls.Add(this.btnSelectAll);
            resources.ApplyResources(this.grpShowToolOptionsControl, "grpShowToolOptionsControl");
            this.grpShowToolOptionsControl.Name = "grpShowToolOptionsControl";
            this.optionsControlTools.CheckOnClick = true;
            this.optionsControlTools.FormattingEnabled = true;
            resources.ApplyResources(this.optionsControlTools, "optionsControlTools");
            this.optionsControlTools.Name = "optionsControlTools";
            // 
            // btnSelectNothing
            // 
            resources.ApplyResources(this.btnSelectNothing, "btnSelectNothing");
            this.btnSelectNothing.Name = "btnSelectNothing";
            this.btnSelectNothing.Click += new System.EventHandler(this.btnSelectNothing_Click);
            // 
            // btnInvertSelection
            // 
            resources.ApplyResources(this.btnInvertSelection, "btnInvertSelection");
            this.btnInvertSelection.Name = "btnInvertSelection";
            this.btnInvertSelection.Click += new System.EventHandler(this.btnInvertSelection_Click);
            // 
            // btnSelectAll
            // 
            resources.ApplyResources(this.btnSelectAll, "btnSelectAll");
            this.btnSelectAll.Name = "btnSelectAll";
            this.btnSelectAll.Click += new System.EventHandler(this.btnSelectAll_Click);
            // 
            // lblHint
            // 
            resources.ApplyResources(this.lblHint, "lblHint");
            this.lblHint.Name = "lblHint";
            // 
            // HtmlHelpSettingsPage
            // 
            this.Controls.Add(this.grpShowToolOptionsControl);
            this.Name = "HtmlHelpSettingsPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.grpShowToolOptionsControl)).EndInit();
            this.grpShowToolOptionsControl.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
        #endregion
        #endregion
    }
}
