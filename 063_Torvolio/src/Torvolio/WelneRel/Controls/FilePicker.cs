/*
 * A clickable label that holds one file path, chosen through an open or save dialog built for the
 * configured CyFileType and optional IFileTypeCategory. A left click or the first context menu
 * entry runs the dialog, and the second entry clears the path. The full value is kept in fileName.
 * The Path getter and the label text show it made relative through the category's default paths,
 * or else the IORegister default paths of the file type, and they fall back to the full value when
 * neither yields a relative form. Each Path assignment refreshes label and tooltip and raises
 * PathChanged.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Controls;

namespace Torvolio.WelneRel.Controls
{
    /// <summary>
    /// A label to pick a file. Uses IORegister.
    /// </summary>
    [ToolboxItem(true)]
    [ToolboxBitmap(typeof(FilePicker), "Torvolio.WelneRel.Controls.FilePicker.bmp")]
    public class FilePicker : PathLabel
    {
        /// <summary>
        /// Selects the IORegister used for the menu entry text, for relative paths when no category
        /// is set, and for the dialog type.
        /// </summary>
        private CyFileType fileType;
        /// <summary>
        /// Holds the path exactly as assigned; the relative form is computed from it on every read
        /// and never stored.
        /// </summary>
        private string fileName = String.Empty;
        /// <summary>
        /// When set, this category takes precedence over the IORegister in MakeRelativePath and is
        /// also handed to the dialog.
        /// </summary>
        private IFileTypeCategory fileTypeCategory;
        private bool useSaveFileDlg;
        private bool useRelativePath = true;

        private ContextMenuStrip contextMenuStrip;
        private System.Windows.Forms.ToolTip filePickerToolTip;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Kept so the FileType setter can retitle this entry with the new type name.
        /// </summary>
        private readonly ToolStripItem miChooseFile;

        [Description("Occurs when the property 'Path' has changed.")]
        public event EventHandler PathChanged;

        /// <summary>
        /// Initializes a new instance of the <see cref="FilePicker"/> class
        /// with CyFileType.Undefined.
        /// </summary>
        public FilePicker() : this(CyFileType.Undefined)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FilePicker"/> class
        /// using the specifified <see cref="CyFileType"/>.
        /// </summary>
        public FilePicker(CyFileType fileType)
        {
            // Must run first, because it creates contextMenuStrip and filePickerToolTip, which the
            // lines below and UpdateLabel use.
            this.InitializeComponent();

            this.fileType = fileType;

            // A left-button press opens the dialog directly; other buttons leave the context menu
            // to act.
            this.MouseDown += new MouseEventHandler(this.FilePicker_MouseDown);

            // Add Contextmenu-Item
            miChooseFile = this.contextMenuStrip.Items.Add(this.GetTypeString(), ResourceHelper.LoadBitmap("imgFolderAdd"), this.miChooseFile_Click);
            // The second entry clears the path through the Path setter, so the label empties and
            // PathChanged fires.
            this.contextMenuStrip.Items.Add(ResourceHelper.GetString("mnuRemoveFile"), ResourceHelper.LoadBitmap("imgFolderRemove"), this.miRemove_Click);
        }

#region ctor/dtor
        protected override void Dispose(bool disposing)
        {
            // components owns the context menu and the tooltip, so disposing it releases both.
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }
#endregion

#region Properties

        /// <summary>
        /// Gets or sets a value indicating the file name.
        /// </summary>
        [Category("FilePicker")]
        [Browsable(false)]
        [DefaultValue("")]
        public string Path
        {
            get
            {
                // Returns the same text the label shows in relative mode, not the stored full
                // path.
                if (this.useRelativePath)
                {
                    return this.MakeRelativePath(this.fileName);
                }
                else
                {
                    return this.fileName;
                }
            }
            set 
            { 
                // No check on the value; an unchanged value still refreshes the label and raises
                // PathChanged.
                this.fileName = value;
                this.UpdateLabel();
                this.FirePathChanged(null);
            }
        }

        /// <summary>
        /// Gets or sets the indication of a file type. This type of files can be choosed.
        /// </summary>
        [Description("The 'CyFileType' to choose by this control.")]
        [Category("FilePicker")]
        [Browsable(true)]
        [DefaultValue(CyFileType.Undefined)]
        public CyFileType FileType
        {
            get { return this.fileType; }
            set 
            { 
                this.fileType = value;
                if (this.miChooseFile != null)
                    this.miChooseFile.Text = this.GetTypeString();

                // In absolute mode the label is just fileName, which the type doesn't affect, so
                // only relative mode needs a refresh.
                if (this.useRelativePath)
                {
                    this.UpdateLabel();
                }
            }
        }

        [Category("FilePicker")]
        [DefaultValue(null)]
        [Browsable(false)]
        public IFileTypeCategory FileTypeCategory
        {
            get { return this.fileTypeCategory; }
            set { this.fileTypeCategory = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to show and return a 
        /// relative path if possible or not.
        /// </summary>
        [Browsable(true)]
        [Description("Indicating whether to show and return a relative path if possible or not.")]
        [Category("FilePicker")]
        [DefaultValue(true)]
        public bool UseRelativePath
        {
            get { return this.useRelativePath; }
            // The label is not recalculated here; the new mode shows after the next Path or
            // FileType assignment.
            set { this.useRelativePath = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not the save-file-dialog
        /// should be shown. If false, the open-file-dialog is used.
        /// </summary>
        [Browsable(true)]
        [Description("Indicating whether to show the save-file-dialog instead of the open-file-dialog.")]
        [Category("FilePicker")]
        [DefaultValue(false)]
        public bool UseSaveFileDialog
        {
            get { return this.useSaveFileDlg; }
            // Read only when CreateFileDialog runs, so a change applies to the next dialog.
            set { this.useSaveFileDlg = value; }
        }

#endregion

#region Designer could not resolve the Default Values 

        /// <summary>
        /// These defaults match what InitializeComponent sets, so the designer treats those values
        /// as unchanged.
        /// </summary>
        [DefaultValue(typeof(Color), "White")]
        public override Color BackColor
        {
            get { return base.BackColor; }
            set { base.BackColor = value; }
        }

        [DefaultValue(typeof(BorderStyle), "FixedSingle")]
        public override BorderStyle BorderStyle
        {
            get { return base.BorderStyle; }
            set { base.BorderStyle = value; }
        }

        [DefaultValue(typeof(Cursor), "Hand")]
        public override Cursor Cursor
        {
            get { return base.Cursor; }
            set { base.Cursor = value; }
        }

#endregion

        protected virtual void FirePathChanged(EventArgs e)
        {
            // The Path setter calls this with null, so handlers receive null as event data.
            if (this.PathChanged != null) PathChanged(this, e);
        }

#region Event-Handlers
        private void FilePicker_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                this.RunDialog();
            }
        }

        private void miChooseFile_Click(Object sender, EventArgs e)
        {
            this.RunDialog();
        }

        private void miRemove_Click(Object sender, EventArgs e)
        {
            this.Path = String.Empty;
        }
#endregion

#region Private Helpers

        private void RunDialog()
        {
            CyFileDialog fileDlg = this.CreateFileDialog();

            // The current file is preselected only when it exists on disk; otherwise the dialog
            // opens without an initial file.
            if (!String.IsNullOrEmpty(this.fileName))
            {
                if (System.IO.File.Exists(this.fileName))
                {
                    fileDlg.InitialFile = this.fileName;
                }
            }

            // Cancel leaves the path untouched; OK goes through the Path setter, which updates the
            // label and raises PathChanged.
            if (fileDlg.ShowDialog(this) == DialogResult.OK)
            {
                this.Path = fileDlg.ChosenFile;
            }
        }

        private string MakeRelativePath(string path)
        {
            string relPath = null;

            // The category wins even when an IORegister exists for fileType.
            if (this.fileTypeCategory != null)
            {
                // Use associated category
                relPath = this.fileTypeCategory.DefaultPaths.GetRelativePath(path);
            }
            else
            {
                // Get folder information from IORegister default paths (relative)
                IORegister ioReg = IOManager.IORegistry[this.fileType];
                // With no register for the type, relPath stays null and the full path is returned
                // below.
                if (ioReg != null)
                {
                    relPath = ioReg.DefaultPaths.GetRelativePath(path);
                }
            }

            // A null or empty result means no default path applied, so the input comes back
            // unchanged.
            if (String.IsNullOrEmpty(relPath))
            {
                return path;
            }
            else
            {
                return relPath;
            }
        }

        private void UpdateLabel()
        {
            if (this.useRelativePath)
            {
                this.Text = this.MakeRelativePath(this.fileName);
            }
            else
            {
                this.Text = this.fileName;
            }
            // The tooltip repeats the label text, so a path cut off by the label width stays
            // readable.
            this.filePickerToolTip.SetToolTip(this, this.Text);
        }

        /// <summary>
        /// Gets the translated string indicating a file type.
        /// </summary>
        private string GetTypeString()
        {
            IORegister ioReg = IOManager.IORegistry[this.fileType];
            if (ioReg != null)
            {
                // mnuChooseFile is a format string that receives the localized type name.
                return String.Format(ResourceHelper.GetString("mnuChooseFile"), ioReg.LocalizedFileTypeName);
            }
            else
            {
                // hier sollte auf alle Fälle ein Plugin dahinter stecken!
                return "";
            }
        }

        private CyFileDialog CreateFileDialog()
        {
            CyFileDialog fileDlg;
            // UseSaveFileDialog picks the dialog class; both are built for the same fileType.
            if (!this.useSaveFileDlg)
            {
                fileDlg = new CyOpenFileDialog(this.fileType);
            }
            else
            {
                fileDlg = new CySaveFileDialog(this.fileType);
            }

            // May be null, matching the null check in MakeRelativePath.
            fileDlg.FileTypeCategory = this.fileTypeCategory;

            return fileDlg;
        }

#endregion // Private helpers

#region Designergenerierter Code

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.contextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.filePickerToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.SuspendLayout();
            // 
            // contextMenuStrip
            // 
            this.contextMenuStrip.Name = "contextMenuStrip";
            this.contextMenuStrip.Size = new System.Drawing.Size(61, 4);
            // 
            // filePickerToolTip
            // 
            this.filePickerToolTip.AutoPopDelay = 5000;
            this.filePickerToolTip.InitialDelay = 300;
            this.filePickerToolTip.ReshowDelay = 100;
            // 
            // FilePicker
            // 
            this.BackColor = System.Drawing.Color.White;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.ContextMenuStrip = this.contextMenuStrip;
            this.Cursor = System.Windows.Forms.Cursors.Hand;
            this.ResumeLayout(false);

        }

        #endregion
#endregion
    }
}
