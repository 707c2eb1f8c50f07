/*
 * Builds the properties page for a plan child: a name editor plus a frame group that holds a
 * show-frame check box, a label and a line-style preview, each placed and sized from the page's
 * resources. The parameterless constructor builds the full control tree through
 * InitializeComponent. Passing true instead only reads the page's size and caption from the same
 * resources into preInitSize and preInitText and sets preInitialized. The change handlers wired in
 * InitializeComponent are defined in the page's events part.
 */
namespace Torvolio.PlugIns.PlanComposition.PlanChild
{
    partial class PlanChildPropertiesPage
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private Infragistics.Win.Misc.UltraGroupBox grpFrame;
        private System.Windows.Forms.CheckBox chkShowFrame;
        private System.Windows.Forms.Label lblLineStyle;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor edtName;
        private System.Windows.Forms.Label lblName;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview linePropertiesPreview1;

        /// <summary>
        /// Creates a standard-instance of the dialog page.
        /// </summary>
        public PlanChildPropertiesPage()
            : this(false)
        {
        }

        /// <summary>
        /// Used for creation of preview-dialog instaces. Preview-dialogs are
        /// used in plug-ins to implement the get_PropertiesDialog()-
        /// method of the ICyPlugIn-interface.
        /// </summary>
        /// <param name="preInitialize">
        /// Pass true to create a simple instance of the dialog, false to create
        /// a standard-instance.
        /// </param>
        public PlanChildPropertiesPage(bool preInitialize)
        {
            // In this branch InitializeComponent is not called, so every control field stays null;
            // only the size and text read below exist on such an instance.
            if (preInitialize)
            {
                preInitialized = true;

                System.Resources.ResourceManager resources =
                    new System.Resources.ResourceManager(typeof(PlanChildPropertiesPage));

                // "$this.Size" and "$this.Text" are the resource keys the designer uses for the
                // page itself; the cast requires the stored object to be a Size.
                preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
                preInitText = resources.GetString("$this.Text");
            }
            else
                InitializeComponent();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // disposing is true only for an explicit Dispose call, so owned components are
            // released there and not from a finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PlanChildPropertiesPage));
            this.grpFrame = new Infragistics.Win.Misc.UltraGroupBox();
            this.chkShowFrame = new System.Windows.Forms.CheckBox();
            this.lblLineStyle = new System.Windows.Forms.Label();
            this.linePropertiesPreview1 = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.edtName = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.lblName = new System.Windows.Forms.Label();

            ((System.ComponentModel.ISupportInitialize)(this.grpFrame)).BeginInit();
            this.grpFrame.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();

            this.SuspendLayout();
            // 
            // grpFrame
            // 
            this.grpFrame.Controls.Add(this.chkShowFrame);
            this.grpFrame.Controls.Add(this.lblLineStyle);
            this.grpFrame.Controls.Add(this.linePropertiesPreview1);
            resources.ApplyResources(this.grpFrame, "grpFrame");
            this.grpFrame.Name = "grpFrame";
            // 
            // chkShowFrame
            // 
            resources.ApplyResources(this.chkShowFrame, "chkShowFrame");
            this.chkShowFrame.Name = "chkShowFrame";
            this.chkShowFrame.UseVisualStyleBackColor = true;
            this.chkShowFrame.CheckedChanged += new System.EventHandler(this.chkShowFrame_CheckedChanged);
            // 
            // lblLineStyle
            // 
            resources.ApplyResources(this.lblLineStyle, "lblLineStyle");
            this.lblLineStyle.Name = "lblLineStyle";
            // 
            // linePropertiesPreview1
            // 
            this.linePropertiesPreview1.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.linePropertiesPreview1, "linePropertiesPreview1");
            this.linePropertiesPreview1.Name = "linePropertiesPreview1";
            this.linePropertiesPreview1.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.linePropertiesPreview1_PropertiesChanged);
            // 
            // edtName
            // 
            resources.ApplyResources(this.edtName, "edtName");
            this.edtName.Name = "edtName";
            this.edtName.ValueChanged += new System.EventHandler(this.edtName_ValueChanged);
            // 
            // lblName
            // 
            resources.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";

            this.Controls.Add(this.edtName);
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.grpFrame);
            this.Name = "PlanChildPropertiesPage";
            resources.ApplyResources(this, "$this");

            ((System.ComponentModel.ISupportInitialize)(this.grpFrame)).EndInit();
            this.grpFrame.ResumeLayout(false);
            this.grpFrame.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();

            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        
    }
}
