using System;
using System.Windows.Forms;
using Torvolio.CyCore.Export;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.IO;
using System.IO;

namespace Torvolio.CyCore.Export
{
    /// <summary>
    /// Dialog page for report settings.
    /// </summary>
    public class ReportDataPage : CyUserDialogPage
    {
        #region Internal Variables

        private ReportDataControl reportDataControl;
        private System.ComponentModel.IContainer components;

        #endregion

        #region Initialization

        #region Constructor

        public ReportDataPage()
            : this(false)
        {

        }
		
		/// <summary>
		/// With preInitialize set, only the size and title are read from resources. Building the
		/// controls waits until PostInitialize.
		/// </summary>
		public ReportDataPage(bool preInitialize)
        {
            if (preInitialize)
            {
                this.preInitialized = true;
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ReportDataPage));
                this.preInitSize = (System.Drawing.Size)(resources.GetObject("$this.ClientSize"));
                this.preInitText = resources.GetString("$this.Text");
                return;
            }

            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        #endregion

        #region Disposal
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Initialize Form Components

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.InitializeUserComponents();
        }

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeUserComponents()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportDataPage));

            this.reportDataControl = new Torvolio.CyCore.Export.ReportDataControl();

            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();

            resources.ApplyResources(this.reportDataControl, "reportDataControl");
            // Matches the minimum size the control sets on itself.
            this.reportDataControl.MinimumSize = new System.Drawing.Size(272, 121);
            this.reportDataControl.Name = "reportDataControl";
            
            this.Controls.Add(this.reportDataControl);
            this.Name = "ReportDataPage";
            resources.ApplyResources(this, "$this");

            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();

            this.ResumeLayout(false);
        }
        #endregion

        #endregion

        #region Instance Methods

        /// <summary>
        /// Reentrancy guard. The data is shared by reference with the control, so this only checks
        /// the type and reports the direction.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
                return UpdateDialogDataResult.None;

            updatingDialogData = true;

            if (!(this.Data is ReportData))
            {
                // The guard must be cleared before the early return, or every later call would
                // return None.
                updatingDialogData = false;
                return UpdateDialogDataResult.Error;
            }

            UpdateDialogDataResult retVal;

            if (updateDialogData)
            {
                retVal = UpdateDialogDataResult.DialogToDataSuccessful;
            }
            else
            {
                retVal = UpdateDialogDataResult.DataToDialogSuccessful;
            }
            updatingDialogData = false;
            return retVal;
        }

        #endregion

        #region Control Events               
        private void lbl_TemplateFile_Click(object sender, EventArgs e)
        {
            CyOpenFileDialog openFileDialog = new CyOpenFileDialog(CyFileType.Report, IOManager.IORegistry[CyFileType.Report].Loaders);
            string path = IOManager.IORegistry[CyFileType.Report].DefaultPaths[0].Path;
            openFileDialog.InitialFolder = new FileSystemFolder(path);
            openFileDialog.InitialFile = ((ReportData)this.Data).TemplateFile;

            DialogResult result = openFileDialog.ShowDialog(this);
        }
		
		#endregion

        #region Overriden Methods

        /// <summary>
        /// Completes the control setup skipped by a pre-initialized constructor.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();
            InitializeComponent();
        }

        /// <summary>
        /// Look to see if our Data member is set and assigned, this way
        /// if we are embedded inside another dialog page we will be able to be
        /// assigned Data when that dialog pages Data is given the value of its
        /// parent.
        /// </summary>
        /// <param name="sender">The CyInitDialogEventArgs object</param>
        /// <param name="e">Contains dialog data.</param>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            base.OnInitDialogPage(sender, e);

            // Hands the same instance to the control, so its edits land directly in the dialog
            // data.
            if (this.Data is ReportData)
                this.reportDataControl.ReportSettings = this.Data as ReportData;
        }
        #endregion
    }
}
