/*
 * Moves the conversion options between the ObjSettings object held in Data and this page's
 * controls. UpdateDialogData works in both directions: with false it fills the controls from the
 * settings, and with true it writes the control values back into them. Both folder labels open the
 * same folder browser and report the change through OnDialogPageChanged. The settings themselves
 * are only written on the next UpdateDialogData(true) call. After each sync the source-path
 * tooltip is refreshed, and the width editor is enabled only while the aspect-ratio box is
 * unchecked.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using TorvolioObjectScaling;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.PlugIns.Converter
{
    /// <summary>
    /// Settings-Page to convert tex objects to obj format
    /// </summary>
    public partial class ConvertTexToObjSettingsPage
        : CyUserDialogPage
    {
        /// <summary>
        /// One dialog instance serves both path labels, so its SelectedPath carries over from the
        /// previous browse into the next one.
        /// </summary>
        private System.Windows.Forms.FolderBrowserDialog folderBrowser;
        private System.Windows.Forms.ToolTip toolTip;
        private RadioButton optAsk;
        private RadioButton optKeep;
        private RadioButton optReplace;
        private System.ComponentModel.IContainer components;
        private Label lblDestinationPath;
        private PathLabel edtNewConvertDir;
        private UltraCheckEditor chkConvertRecursively;
        private Label lblSourcePath;
        private PathLabel edtPathSource;
        private Label label2;
        private Label label1;
        private UltraCheckEditor chkSaveDirStructure;
        private Label lblthickness;
        private CheckBox chkAspectRatio;
        private NumericEditor numThickness;
        private NumericEditor numWidth;
        private NumericEditor numHeight;
        private CheckBox chkTextureBothSided;
        private GroupBox grpOptions;
        private GroupBox grpExistingFiles;
        private GroupBox grpSettings;

        public ConvertTexToObjSettingsPage()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="currentDir">current source dir</param>
        public ConvertTexToObjSettingsPage(string currentDir)
            : this()
        {
        }

        /// <summary>
        /// Release resources
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// set/update dialog data
        /// </summary>
        /// <param name="updateDialogData"></param>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A call made while a sync is already running returns Nothing and touches neither
            // controls nor data.
            if (updatingDialogData)
                return UpdateDialogDataResult.Nothing;
            updatingDialogData = true;
            var dlgData = Data as ObjSettings;
            // ReSharper disable once UseIsOperator.1
            if (dlgData == null)
            {
                // The flag must be reset before this early return, or every later call would stop
                // at the guard above and return Nothing.
                updatingDialogData = false;
                return UpdateDialogDataResult.InvalidDialogData;
            }
            UpdateDialogDataResult result;
            // false copies settings into controls and returns OK; true copies controls into
            // settings and returns UpdateDone.
            if (!updateDialogData)
            {
                // set dialog data
                switch (dlgData.FileHandle)
                {
                    case FileHandling.Ask:
                        optAsk.Checked = true;
                        break;
                    case FileHandling.Keep:
                        optKeep.Checked = true;
                        break;
                    case FileHandling.Replace:
                        optReplace.Checked = true;
                        break;
                }

                edtPathSource.Text = dlgData.BaseDirectory;
                edtNewConvertDir.Text = dlgData.CurrentDirectory;
                chkConvertRecursively.Checked = dlgData.IncludeSubDirs;
                numHeight.Value = dlgData.Height;

                chkAspectRatio.Checked = dlgData.UseAspectRatio;
                numWidth.Value = dlgData.Width;
                numHeight.Value = dlgData.Height;
                numThickness.Value = dlgData.Depth;
                chkTextureBothSided.Checked = dlgData.BothSided;
                
                result = UpdateDialogDataResult.OK;
            }
            else
            {
                // update dialog data
                dlgData.IncludeSubDirs = chkConvertRecursively.Checked;
                dlgData.CurrentDirectory = edtNewConvertDir.Text;
                dlgData.BaseDirectory = edtPathSource.Text;
                dlgData.UseAspectRatio = chkAspectRatio.Checked;
                dlgData.Width = numWidth.Value;
                dlgData.Height = numHeight.Value;
                dlgData.Depth = numThickness.Value;
                dlgData.BothSided = chkTextureBothSided.Checked;
                // The checks run in sequence, so the last checked button wins. For example, with
                // Ask and Replace both checked, FileHandle ends as Replace. With none checked, the
                // previous FileHandle stays.
                if (optAsk.Checked)
                    dlgData.FileHandle = FileHandling.Ask;
                if (optKeep.Checked)
                    dlgData.FileHandle = FileHandling.Keep;
                if (optReplace.Checked)
                    dlgData.FileHandle = FileHandling.Replace;
                result = UpdateDialogDataResult.UpdateDone;
            }
            // These steps run after both directions. The recursive box is re-read from the data,
            // and the tooltip shows the full source path, which the label may not have room to
            // display.
            edtNewConvertDir.Enabled = true;
            chkConvertRecursively.Checked = dlgData.IncludeSubDirs;
            toolTip.SetToolTip(edtPathSource, edtPathSource.Text);
            updatingDialogData = false;
            // This state is only set during a sync. For example, with the aspect-ratio box
            // checked, numWidth is disabled and only height and thickness stay editable.
            numWidth.Enabled = !chkAspectRatio.Checked;
            return result;
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConvertTexToObjSettingsPage));
            this.lblSourcePath = new System.Windows.Forms.Label();
            this.edtPathSource = new Torvolio.CyGUI.Controls.PathLabel();
            this.chkSaveDirStructure = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.chkConvertRecursively = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.lblDestinationPath = new System.Windows.Forms.Label();
            this.edtNewConvertDir = new Torvolio.CyGUI.Controls.PathLabel();
            this.optAsk = new System.Windows.Forms.RadioButton();
            this.optKeep = new System.Windows.Forms.RadioButton();
            this.optReplace = new System.Windows.Forms.RadioButton();
            this.folderBrowser = new System.Windows.Forms.FolderBrowserDialog();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.chkTextureBothSided = new System.Windows.Forms.CheckBox();
            this.numThickness = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblthickness = new System.Windows.Forms.Label();
            this.chkAspectRatio = new System.Windows.Forms.CheckBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.grpOptions = new System.Windows.Forms.GroupBox();
            this.grpExistingFiles = new System.Windows.Forms.GroupBox();
            this.grpSettings = new System.Windows.Forms.GroupBox();
            ((System.ComponentModel.ISupportInitialize)(this.numThickness)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            this.grpOptions.SuspendLayout();
            this.grpExistingFiles.SuspendLayout();
            this.grpSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // lblSourcePath
            // 
            resources.ApplyResources(this.lblSourcePath, "lblSourcePath");
            this.lblSourcePath.Name = "lblSourcePath";
            // 
            // edtPathSource
            // 
            this.edtPathSource.BackColor = System.Drawing.SystemColors.Window;
            this.edtPathSource.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.edtPathSource, "edtPathSource");
            this.edtPathSource.Name = "edtPathSource";
            this.toolTip.SetToolTip(this.edtPathSource, resources.GetString("edtPathSource.ToolTip"));
            this.edtPathSource.Click += new System.EventHandler(this.OnSourcePath_Clicked);
            // 
            // chkSaveDirStructure
            // 
            resources.ApplyResources(this.chkSaveDirStructure, "chkSaveDirStructure");
            this.chkSaveDirStructure.Name = "chkSaveDirStructure";
            // 
            // chkConvertRecursively
            // 
            this.chkConvertRecursively.Checked = true;
            this.chkConvertRecursively.CheckState = System.Windows.Forms.CheckState.Checked;
            resources.ApplyResources(this.chkConvertRecursively, "chkConvertRecursively");
            this.chkConvertRecursively.Name = "chkConvertRecursively";
            this.toolTip.SetToolTip(this.chkConvertRecursively, resources.GetString("chkConvertRecursively.ToolTip"));
            // 
            // lblDestinationPath
            // 
            resources.ApplyResources(this.lblDestinationPath, "lblDesPath");
            this.lblDestinationPath.Name = "lblDesPath";
            // 
            // edtNewConvertDir
            // 
            this.edtNewConvertDir.BackColor = System.Drawing.SystemColors.Window;
            this.edtNewConvertDir.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.edtNewConvertDir, "edtNewConvertDir");
            this.edtNewConvertDir.Name = "edtNewConvertDir";
            this.edtNewConvertDir.Click += new System.EventHandler(this.OnNewConvertDir_Clicked);
            // 
            // optAsk
            // 
            resources.ApplyResources(this.optAsk, "optAsk");
            this.optAsk.Name = "optAsk";
            // 
            // optKeep
            // 
            resources.ApplyResources(this.optKeep, "optKeep");
            this.optKeep.Name = "optKeep";
            // 
            // optReplace
            // 
            resources.ApplyResources(this.optReplace, "optReplace");
            this.optReplace.Name = "optReplace";
            // 
            // chkTextureBothSided
            // 
            resources.ApplyResources(this.chkTextureBothSided, "chkTextureBothSided");
            this.chkTextureBothSided.Name = "chkTextureBothSided";
            this.chkTextureBothSided.UseVisualStyleBackColor = true;
            // 
            // numThickness
            // 
            this.numThickness.BackColor = System.Drawing.Color.Transparent;
            this.numThickness.DecimalPlaces = 3;
            resources.ApplyResources(this.numThickness, "numThickness");
            this.numThickness.MaxValue = 1000;
            this.numThickness.Name = "numThickness";
            this.numThickness.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Numeric;
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = NumericValueType.Numeric;
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = NumericValueType.Numeric;
            // 
            // lblthickness
            // 
            resources.ApplyResources(this.lblthickness, "lblthickness");
            this.lblthickness.Name = "lblthickness";
            // 
            // chkAspectRatio
            // 
            resources.ApplyResources(this.chkAspectRatio, "chkAspectRatio");
            this.chkAspectRatio.Name = "chkAspectRatio";
            this.chkAspectRatio.UseVisualStyleBackColor = true;
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // grpOptions
            // 
            this.grpOptions.Controls.Add(this.lblSourcePath);
            this.grpOptions.Controls.Add(this.grpExistingFiles);
            this.grpOptions.Controls.Add(this.edtPathSource);
            this.grpOptions.Controls.Add(this.chkSaveDirStructure);
            this.grpOptions.Controls.Add(this.edtNewConvertDir);
            this.grpOptions.Controls.Add(this.chkConvertRecursively);
            this.grpOptions.Controls.Add(this.lblDestinationPath);
            resources.ApplyResources(this.grpOptions, "grpOptions");
            this.grpOptions.Name = "grpOptions";
            this.grpOptions.TabStop = false;
            // 
            // grpExistingFiles
            // 
            this.grpExistingFiles.Controls.Add(this.optAsk);
            this.grpExistingFiles.Controls.Add(this.optReplace);
            this.grpExistingFiles.Controls.Add(this.optKeep);
            resources.ApplyResources(this.grpExistingFiles, "grpExistingFiles");
            this.grpExistingFiles.Name = "grpExistingFiles";
            this.grpExistingFiles.TabStop = false;
            // 
            // grpSettings
            // 
            this.grpSettings.Controls.Add(this.chkTextureBothSided);
            this.grpSettings.Controls.Add(this.label2);
            this.grpSettings.Controls.Add(this.numThickness);
            this.grpSettings.Controls.Add(this.label1);
            this.grpSettings.Controls.Add(this.numWidth);
            this.grpSettings.Controls.Add(this.chkAspectRatio);
            this.grpSettings.Controls.Add(this.numHeight);
            this.grpSettings.Controls.Add(this.lblthickness);
            resources.ApplyResources(this.grpSettings, "grpSettings");
            this.grpSettings.Name = "grpSettings";
            this.grpSettings.TabStop = false;
            // 
            // ConvertTexToObjSettingsPage
            // 
            this.Controls.Add(this.grpSettings);
            this.Controls.Add(this.grpOptions);
            this.Name = "ConvertTexToObjSettingsPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.numThickness)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            this.grpOptions.ResumeLayout(false);
            this.grpOptions.PerformLayout();
            this.grpExistingFiles.ResumeLayout(false);
            this.grpSettings.ResumeLayout(false);
            this.grpSettings.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Browse target folder
        /// </summary>
        /// <param name="sender">source</param>
        /// <param name="e">event arguments</param>
        private void OnNewConvertDir_Clicked(Object sender, EventArgs e)
        {
            // Only an OK result updates the label. Cancelling keeps the old text and sends no
            // change notification.
            if (folderBrowser.ShowDialog() == DialogResult.OK)
            {
                edtNewConvertDir.Text = folderBrowser.SelectedPath;
                // This tells the host that the page changed. The ObjSettings object still holds
                // the old path until UpdateDialogData(true) runs.
                OnDialogPageChanged(sender, e);
            }
        }

        /// <summary>
        /// Browse start folder
        /// </summary>
        /// <param name="sender">source</param>
        /// <param name="e">event arguments</param>
        private void OnSourcePath_Clicked(Object sender, EventArgs e)
        {
            if (folderBrowser.ShowDialog() == DialogResult.OK)
            {

                // The same shared browser as the destination label is used, so it opens at
                // whichever folder was chosen last.
                edtPathSource.Text = folderBrowser.SelectedPath;
                OnDialogPageChanged(sender, e);
            }
        }
    }
}
