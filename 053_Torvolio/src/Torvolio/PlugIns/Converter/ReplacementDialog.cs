using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.Converter
{
    /// <summary>
    /// Modal dialog that edits the given ReplacementHandler's properties directly, as each control
    /// changes, before the handler is run.
    /// </summary>
    public class ReplacementDialog : CyDialog
    {
        private RadioButton optFile;
        private RadioButton optFolder;
        private CheckBox chkIncludeSubfolders;
        private FolderPicker folderPicker;
        private Torvolio.WelneRel.Controls.FilePicker filePicker;
        private System.ComponentModel.IContainer components;
        private CheckBox chkOverwriteExistingChunks;
        private readonly ReplacementHandler replacementHandler;

        /// <summary>
        /// standard constructor for visual inheritance
        /// </summary>
        public ReplacementDialog()
        {
            // The parameterless constructor leaves the handler null, so every event handler below
            // checks for null.
            InitializeComponent();
        }

        /// <summary>
        /// Following constructor
        /// </summary>
        /// <param name="replacementHandler">A handler instance for the replacement chunk. This instance determines in which
        /// mode the handler will work and how it will behave.</param>
        public ReplacementDialog(ReplacementHandler replacementHandler)
            :this()
        {
            this.replacementHandler = replacementHandler;
            // The flag keeps the change events raised while the controls are filled from writing
            // partial values back to the handler.
            updatingDialogData = true;
            // The overwrite box is filled from the handler, so it shows the value in effect.
            chkOverwriteExistingChunks.Checked = this.replacementHandler.OverwriteExistingChunks;
            optFile.Checked = this.replacementHandler.SingleFile;
            filePicker.Path = this.replacementHandler.File;
            optFolder.Checked = !this.replacementHandler.SingleFile;
            folderPicker.Path = this.replacementHandler.Folder;
            chkIncludeSubfolders.Checked = this.replacementHandler.IncludeSubfolders;
            updatingDialogData = false;
            // Enable state is set once after loading, since the suppressed events did not set it.
            DisableEnableControls();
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

        #region dialog override

        /// <summary>
        /// Called when the dialog initializes.
        /// The default implementation just calls the registered OnInitDialog methods
        /// </summary>
        /// <param name="sender"><seealso cref="System.Object"/></param>
        /// <param name="e"><seealso cref="CyInitDialogEventArgs"/></param>
        protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
        {
            // Remove mode hides the overwrite option, which only applies when creating, and
            // shrinks the dialog by its height so no gap is left.
            if (replacementHandler.Mode == ReplacementHandler.WorkingMode.Create)
                Text = ResourceHelper.GetString("strReplacementCreate");
            else
                if (replacementHandler.Mode == ReplacementHandler.WorkingMode.Remove)
            {
                Text = ResourceHelper.GetString("strReplacementRemove");
                Height -= chkOverwriteExistingChunks.Height;
                chkOverwriteExistingChunks.Visible = false;
            }
            base.OnInitDialog(sender, e);
        }
        #endregion

        /// <summary>
        /// Called when a radio button with the functionality of <see cref="optFile"/> is changed.
        /// </summary>
        /// <param name="sender"><seealso cref="object"/></param>
        /// <param name="e">Event arguments</param>
        private void OnFileChanged(object sender, EventArgs e)
        {
            if (updatingDialogData || replacementHandler == null)
                return;

            // Both radio buttons raise events when one is toggled; the two handlers write the same
            // value, so the order does not matter.
            replacementHandler.SingleFile = optFile.Checked;
            DisableEnableControls();
        }

        /// <summary>
        /// Called when a radio button with the functionality of <see cref="optFolder"/> is changed.
        /// </summary>
        /// <param name="sender"><seealso cref="object"/></param>
        /// <param name="e">Event arguments</param>
        private void OnFolderChanged(object sender, EventArgs e)
        {
            if (updatingDialogData || replacementHandler == null)
                return;

            replacementHandler.SingleFile = !optFolder.Checked;
            DisableEnableControls();
        }

        /// <summary>
        /// Called when the value of the file picker changes.
        /// </summary>
        /// <param name="sender"><seealso cref="object"/></param>
        /// <param name="e">Event arguments</param>
        private void OnFileInputFinished(object sender, EventArgs e)
        {
            if (updatingDialogData || replacementHandler == null)
                return;
            replacementHandler.File = filePicker.Path;
        }

        /// <summary>
        /// Called when the value of the folder picker changes.
        /// </summary>
        /// <param name="sender"><seealso cref="object"/></param>
        /// <param name="e">Event arguments</param>
        private void OnFolderInputFinished(object sender, EventArgs e)
        {
            if (updatingDialogData || replacementHandler == null)
                return;
            replacementHandler.Folder = folderPicker.Path;
        }

        /// <summary>
        /// Called when the include-subfolders check box changes its state.
        /// </summary>
        /// <param name="sender"><seealso cref="object"/></param>
        /// <param name="e">Event arguments</param>
        private void OnIncludeSubfoldersChanged(object sender, EventArgs e)
        {
            if (updatingDialogData || replacementHandler == null)
                return;
            replacementHandler.IncludeSubfolders = chkIncludeSubfolders.Checked;
        }

        /// <summary>
        /// Called when the overwrite-existing check box changes its state.
        /// </summary>
        /// <param name="sender"><seealso cref="object"/></param>
        /// <param name="e">Event arguments</param>
        private void OnlyCreateNewChanged(object sender, EventArgs e)
        {
            if (updatingDialogData || replacementHandler == null)
                return;
            replacementHandler.OverwriteExistingChunks = chkOverwriteExistingChunks.Checked;
        }

        /// <summary>
        /// Enables or disables controls depending on whether the single file or folder mode is active.
        /// </summary>
        private void DisableEnableControls()
        {
            if (replacementHandler == null)
                return;
            // Only the picker for the active mode is enabled; the subfolder option applies only in
            // folder mode.
            filePicker.Enabled = replacementHandler.SingleFile;
            folderPicker.Enabled = !replacementHandler.SingleFile;
            chkIncludeSubfolders.Enabled = !replacementHandler.SingleFile;
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReplacementDialog));
            this.optFile = new System.Windows.Forms.RadioButton();
            this.optFolder = new System.Windows.Forms.RadioButton();
            this.chkIncludeSubfolders = new System.Windows.Forms.CheckBox();
            this.folderPicker = new Torvolio.CyGUI.Controls.FolderPicker();
            this.filePicker = new Torvolio.WelneRel.Controls.FilePicker();
            this.chkOverwriteExistingChunks = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // optFile
            // 
            resources.ApplyResources(this.optFile, "optFile");
            this.optFile.Name = "optFile";
            this.optFile.TabStop = true;
            this.optFile.UseVisualStyleBackColor = true;
            this.optFile.CheckedChanged += new System.EventHandler(this.OnFileChanged);
            // 
            // optFolder
            // 
            resources.ApplyResources(this.optFolder, "optFolder");
            this.optFolder.Name = "optFolder";
            this.optFolder.TabStop = true;
            this.optFolder.UseVisualStyleBackColor = true;
            this.optFolder.CheckedChanged += new System.EventHandler(this.OnFolderChanged);
            // 
            // chkIncludeSubfolders
            // 
            resources.ApplyResources(this.chkIncludeSubfolders, "chkIncludeSubfolders");
            this.chkIncludeSubfolders.Name = "chkIncludeSubfolders";
            this.chkIncludeSubfolders.UseVisualStyleBackColor = true;
            this.chkIncludeSubfolders.CheckedChanged += new System.EventHandler(this.OnIncludeSubfoldersChanged);
            // 
            // folderPicker
            // 
            resources.ApplyResources(this.folderPicker, "folderPicker");
            this.folderPicker.Name = "folderPicker";
            this.folderPicker.PathChanged += new System.EventHandler(this.OnFolderInputFinished);
            // 
            // filePicker
            // 
            this.filePicker.FileType = CyFileType.CyFile;
            resources.ApplyResources(this.filePicker, "filePicker");
            this.filePicker.Name = "filePicker";
            this.filePicker.PathChanged += new System.EventHandler(this.OnFileInputFinished);
            // 
            // chkOverwriteExistingChunks
            // 
            resources.ApplyResources(this.chkOverwriteExistingChunks, "chkOverwriteExistingChunks");
            this.chkOverwriteExistingChunks.Name = "chkOverwriteExistingChunks";
            this.chkOverwriteExistingChunks.UseVisualStyleBackColor = true;
            this.chkOverwriteExistingChunks.CheckedChanged += new System.EventHandler(this.OnlyCreateNewChanged);
            // 
            // ReplacementDialog
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chkOverwriteExistingChunks);
            this.Controls.Add(this.filePicker);
            this.Controls.Add(this.folderPicker);
            this.Controls.Add(this.chkIncludeSubfolders);
            this.Controls.Add(this.optFolder);
            this.Controls.Add(this.optFile);
            this.Name = "ReplacementDialog";
            this.Controls.SetChildIndex(this.optFile, 0);
            this.Controls.SetChildIndex(this.optFolder, 0);
            this.Controls.SetChildIndex(this.chkIncludeSubfolders, 0);
            this.Controls.SetChildIndex(this.folderPicker, 0);
            this.Controls.SetChildIndex(this.filePicker, 0);
            this.Controls.SetChildIndex(this.chkOverwriteExistingChunks, 0);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
