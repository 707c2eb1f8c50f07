/*
 * Shows an ImportContext to the user: on init it fills the file path, project name and the 2D and
 * 3D preview images from the project tree, and when data is written to the controls it hands that
 * project tree to the checkbox tree view. Changes raised by the tree view feed into the base
 * dialog through OnDialogChanged. Two buttons open the application settings dialog and the
 * extended data dialog of the current import data.
 */
using System;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using AcpImport.Elements;
using DoorDialogs;

namespace Torvolio.PlugIns.AcpLoader
{
    /// <summary>
    /// Import acp dialog
    /// </summary>
    public class AcpImportDialog : CyDialog
    {
        #region Fields
        private System.Windows.Forms.GroupBox grpProjectInfo;
        private System.Windows.Forms.GroupBox grpPreview;
        private System.Windows.Forms.GroupBox grpCommon;
        private System.Windows.Forms.Label lblNameValue;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.Label lblFile;
        private Torvolio.CyGUI.Controls.PathLabel lblFilePath;
        private System.Windows.Forms.PictureBox pic3DPreview;
        private System.Windows.Forms.PictureBox pic2DPreview;
        private System.Windows.Forms.Button btnSettings;
        private ProjectInfoTreeView acpInfoTree;
        private System.Windows.Forms.Button btnExtendedData;
        private System.ComponentModel.IContainer components = null;
        #endregion

        #region Construction
        /// <summary>
        /// Initializes a new instance of the <see cref="AcpImportDialog"/> class.
        /// </summary>
        public AcpImportDialog()
            : base(DialogCreateFlags.ResizableDialog|DialogCreateFlags.DataFeedbackBottom)
        {
            this.InitializeComponent();
            // The project tree gets the initial focus, and each change it reports is routed to the
            // base dialog's change handling.
            this.initiallyFocusedControl = this.acpInfoTree;
            this.acpInfoTree.ProjectInfoChanged += new EventHandler(this.OnDialogChanged);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.components != null)
                {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region CyDialog Implementation
        protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
        {
            ImportContext data = this.Data as ImportContext;
            if (data != null)
            {
                this.lblFilePath.Text = data.FileName;
                // Expects Initialize to have run, since ProjectInfo is read without a null check.
                this.lblNameValue.Text = data.ProjectInfo.Name;
                // Preview images are set only when the project carries preview info; otherwise the
                // boxes keep their white background.
                if (data.ProjectInfo.PreviewInfo != null)
                {
                    this.pic2DPreview.BackgroundImage = data.ProjectInfo.PreviewInfo.Image;
                    this.pic3DPreview.BackgroundImage = data.ProjectInfo.PreviewInfo.Image3D;
                }
            }
            base.OnInitDialog(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Guards against a nested call while an update is already in progress.
            if (this.updatingDialogData)
            {
                return UpdateDialogDataResult.NotHandled;
            }
            ImportContext data = this.Data as ImportContext;
            if (data == null)
            {
                return UpdateDialogDataResult.IllegalArgument;
            }
            this.updatingDialogData = true;
            UpdateDialogDataResult result;
            // Reading from the controls copies nothing; this direction only reports DataRead.
            if (updateDialogData)
            {
                result = UpdateDialogDataResult.DataRead;
            }
            else
            {
                // Writing to the controls hands the project tree to the tree view.
                this.acpInfoTree.ProjectInfo = data.ProjectInfo;
                result = UpdateDialogDataResult.DataWritten;
            }
            this.updatingDialogData = false;
            return result;
        }
        #endregion

        #region Event Handler
        /// <summary>
        /// Opens the settings dialog.
        /// </summary>
        private void btnSettings_Click(object sender, EventArgs e)
        {
            CyCore.Application.Settings.ShowDialog(this, DialogCreateFlags.ResizableDialog|DialogCreateFlags.DataFeedbackBottom, 4);
        }

        private void btnExtendedData_Click(object sender, EventArgs e)
        {
            ImportContext data = this.Data as ImportContext;
            // Without import data or extended data there is nothing to edit, so the click is
            // ignored.
            if (data==null || data.ExtendedData==null)
            {
                return;
            }
            data.ExtendedData.ShowDialog(this);
        }             
        #endregion

        #region Designer
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AcpImportDialog));
            this.grpProjectInfo = new System.Windows.Forms.GroupBox();
            this.grpPreview = new System.Windows.Forms.GroupBox();
            this.pic3DPreview = new System.Windows.Forms.PictureBox();
            this.pic2DPreview = new System.Windows.Forms.PictureBox();
            this.grpCommon = new System.Windows.Forms.GroupBox();
            this.btnSettings = new System.Windows.Forms.Button();
            this.lblNameValue = new System.Windows.Forms.Label();
            this.lblName = new System.Windows.Forms.Label();
            this.lblFile = new System.Windows.Forms.Label();
            this.lblFilePath = new Torvolio.CyGUI.Controls.PathLabel();
            this.btnExtendedData = new System.Windows.Forms.Button();
            this.acpInfoTree = new ProjectInfoTreeView();
            this.grpProjectInfo.SuspendLayout();
            this.grpPreview.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pic3DPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pic2DPreview)).BeginInit();
            this.grpCommon.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpProjectInfo
            // 
            this.grpProjectInfo.Controls.Add(this.acpInfoTree);
            resources.ApplyResources(this.grpProjectInfo, "grpProjectInfo");
            this.grpProjectInfo.Name = "grpProjectInfo";
            this.grpProjectInfo.TabStop = false;
            // 
            // grpPreview
            // 
            this.grpPreview.Controls.Add(this.pic3DPreview);
            this.grpPreview.Controls.Add(this.pic2DPreview);
            resources.ApplyResources(this.grpPreview, "grpPreview");
            this.grpPreview.Name = "grpPreview";
            this.grpPreview.TabStop = false;
            // 
            // pic3DPreview
            // 
            this.pic3DPreview.BackColor = System.Drawing.Color.White;
            resources.ApplyResources(this.pic3DPreview, "pic3DPreview");
            this.pic3DPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pic3DPreview.Name = "pic3DPreview";
            this.pic3DPreview.TabStop = false;
            // 
            // pic2DPreview
            // 
            this.pic2DPreview.BackColor = System.Drawing.Color.White;
            resources.ApplyResources(this.pic2DPreview, "pic2DPreview");
            this.pic2DPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pic2DPreview.Name = "pic2DPreview";
            this.pic2DPreview.TabStop = false;
            // 
            // grpCommon
            // 
            this.grpCommon.Controls.Add(this.btnExtendedData);
            this.grpCommon.Controls.Add(this.btnSettings);
            this.grpCommon.Controls.Add(this.lblNameValue);
            this.grpCommon.Controls.Add(this.lblName);
            this.grpCommon.Controls.Add(this.lblFile);
            this.grpCommon.Controls.Add(this.lblFilePath);
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.Name = "grpCommon";
            this.grpCommon.TabStop = false;
            // 
            // btnSettings
            // 
            resources.ApplyResources(this.btnSettings, "btnSettings");
            this.btnSettings.Name = "btnSettings";
            this.btnSettings.UseVisualStyleBackColor = true;
            this.btnSettings.Click += new System.EventHandler(this.btnSettings_Click);
            // 
            // lblNameValue
            // 
            resources.ApplyResources(this.lblNameValue, "lblNameValue");
            this.lblNameValue.Name = "lblNameValue";
            // 
            // lblName
            // 
            resources.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";
            // 
            // lblFile
            // 
            resources.ApplyResources(this.lblFile, "lblFile");
            this.lblFile.Name = "lblFile";
            // 
            // lblFilePath
            // 
            resources.ApplyResources(this.lblFilePath, "lblFilePath");
            this.lblFilePath.Name = "lblFilePath";
            // 
            // btnExtendedData
            // 
            resources.ApplyResources(this.btnExtendedData, "btnExtendedData");
            this.btnExtendedData.Name = "btnExtendedData";
            this.btnExtendedData.UseVisualStyleBackColor = true;
            this.btnExtendedData.Click += new System.EventHandler(this.btnExtendedData_Click);
            // 
            // acpInfoTree
            // 
            this.acpInfoTree.CheckBoxes = true;
            resources.ApplyResources(this.acpInfoTree, "acpInfoTree");
            this.acpInfoTree.Name = "acpInfoTree";
            // 
            // AcpImportDialog
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.grpCommon);
            this.Controls.Add(this.grpProjectInfo);
            this.Controls.Add(this.grpPreview);
            this.Name = "AcpImportDialog";
            this.Controls.SetChildIndex(this.grpPreview, 0);
            this.Controls.SetChildIndex(this.grpProjectInfo, 0);
            this.Controls.SetChildIndex(this.grpCommon, 0);
            this.grpProjectInfo.ResumeLayout(false);
            this.grpPreview.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pic3DPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pic2DPreview)).EndInit();
            this.grpCommon.ResumeLayout(false);
            this.grpCommon.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
