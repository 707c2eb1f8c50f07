/*
 * Lets the user edit a folder's display name and preview image, which are stored in a descriptor
 * file next to the folder. OnInitDialog reads the name and image from the folder's ".path" file,
 * or from its ".dir" file if there is no ".path" file, into _name and _image.
 * UpdateDialogData(false) then shows them in the text box and picture box. Typing updates _name,
 * and clicking the picture loads a new bitmap into _image. When the dialog closes with OK, both
 * are written to the ".path" file, which is either rewritten through a ".old" backup or newly
 * created.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;



namespace Torvolio.CyCatalog
{
  ///////////////////////////////////////////////////////////////////////////////
  // Torvolio.CyCatalog.EditFolderDialog
  ///////////////////////////////////////////////////////////////////////////////

  public class EditFolderDialog : CyDialog
  {
    /// <summary>
    /// Folder path without an extension; ".path" or ".dir" is appended to it to find the descriptor
    /// files.
    /// </summary>
    private string _folder;
    /// <summary>
    /// The dialog owns this image. It is replaced in OnImageClicked, disposed in Dispose, and only
    /// clones of it are handed to descriptor files.
    /// </summary>
    private System.Drawing.Image _image;
    private GroupBox grpName;
    private GroupBox grpImage;
    private PictureBox picPreview;
    private TextBox txtName;
    private Label lblHint;
    private readonly System.ComponentModel.IContainer components;
    /// <summary>
    /// Starts empty, so the text box stays blank when no descriptor can be read.
    /// </summary>
    private string _name = string.Empty;



    ///////////////////////////////////////////////////////////////////////////
    // construction
    ///////////////////////////////////////////////////////////////////////////



    public EditFolderDialog() :
      base(DialogCreateFlags.NoContextHelpButton)
    {
      InitializeComponent();
    }



    ///////////////////////////////////////////////////////////////////////////
    // dispose
    ///////////////////////////////////////////////////////////////////////////



    protected override void Dispose(bool disposing)
    {
      if (disposing) {
        if (components != null) {
          components.Dispose();
        }
        // picPreview only references this image, so the dialog releases it here.
        if (_image != null) {
          _image.Dispose();
          _image = null;
        }
      }
      base.Dispose(disposing);
    }



    ///////////////////////////////////////////////////////////////////////////
    // properties
    ///////////////////////////////////////////////////////////////////////////



    public string Folder
    {
      get
      {
        return _folder;
      }

      set
      {
        _folder = value;
      }
    }



    ///////////////////////////////////////////////////////////////////////////
    // event handling
    ///////////////////////////////////////////////////////////////////////////



    private void OnNameChanged(object sender, System.EventArgs e)
    {
      // _name follows every edit, since UpdateDialogData(true) collects nothing from the controls.
      _name = txtName.Text;
    }



    private void OnImageClicked(object sender, System.EventArgs e)
    {
      CyOpenFileDialog dialog = new CyOpenFileDialog(CyFileType.Image);
      if (dialog.ShowDialog(this) == DialogResult.OK) {
        string file;
        // A relative choice is resolved against the default paths registered for the image file
        // type.
        if (PathListItem.IsRelativePath(dialog.ChosenFile)) {
          file = IOManager.IORegistry[CyFileType.Image].DefaultPaths.
            GetAbsolutePath(dialog.ChosenFile);
        }
        else {
          file = dialog.ChosenFile;
        }
        // The old image is released before loading, so a failed load leaves no image rather than
        // the previous one.
        if (_image != null) {
          _image.Dispose();
          _image = null;
        }
        if (!string.IsNullOrEmpty(file) && System.IO.File.Exists(file)) {
          // The Bitmap constructor throws on unreadable files; the error is logged and _image
          // stays null.
          try {
            _image = new System.Drawing.Bitmap(file);
          }
          catch (System.Exception ex) {
            Logging.Log(this, new BaseInvalidOperationException(file, ex));
          }
        }
        // Pushes the new image, or none, into the preview.
        UpdateDialogData(false);
      }
    }



    ///////////////////////////////////////////////////////////////////////////
    // dialog functions
    ///////////////////////////////////////////////////////////////////////////



    protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
    {
      // With no folder set, nothing is loaded and both fields stay empty.
      if (!string.IsNullOrEmpty(_folder)) {
        PreviewInfo info = null;
        string pathFile = pathFilename;
        // A ".path" file wins; the ".dir" file is read only when no ".path" file exists.
        if (System.IO.File.Exists(pathFile)) {
          info = PathFile.CreatePreviewInfo(pathFile);
        }
        else {
          string dirFile = _folder + ".dir";
          if (System.IO.File.Exists(dirFile)) {
            info = DirFile.CreatePreviewInfo(dirFile);
          }
        }
        if (info != null) {
          _name = info.Name;
          if (info.Image != null) {
            // The clone gives the dialog an image of its own, independent of info, which is
            // disposed next.
            _image = (System.Drawing.Image)info.Image.Clone();
          }
          info.Dispose();
        }
      }
      base.OnInitDialog(sender, e);
    }



    protected override UpdateDialogDataResult UpdateDialogData(
      bool updateDialogData)
    {
      // A call made while another is running returns Abort and changes nothing.
      if (updatingDialogData) {
        return UpdateDialogDataResult.Abort;
      }
      updatingDialogData = true;
      UpdateDialogDataResult result;
      // Nothing to copy here, as _name and _image are already kept current by the event handlers.
      if (updateDialogData) {
        // from dialog to data

        result = UpdateDialogDataResult.CollectValues;
      }
      else {
        // from data to dialog
        txtName.Text = _name;
        
        // The picture box shows _image itself, not a copy, so _image must stay alive while it is
        // shown.
        picPreview.Image = _image;
        picPreview.Refresh();
        
        result = UpdateDialogDataResult.PutValues;
      }
      updatingDialogData = false;
      return result;
    }



    protected override void OnFinishingDialog(
      object sender, CyFinishDialogEventArgs e)
    {
      base.OnFinishingDialog(sender, e);
      // Only OK writes anything; any other result leaves the files untouched.
      if (e.Result != DialogResult.OK) {
        return;
      }

      // write external file, if possible
      try {
        string pathFile = pathFilename;
        if (System.IO.File.Exists(pathFile)) {
          PathFile file = new PathFile();
          try {
            // If Read returns false, the existing file is left as it is.
            if (file.Read(pathFile)) {
              file.Name = _name;
              // The file gets its own clone, so disposing it does not affect _image, which the
              // dialog still owns. Without an image the file keeps an empty one, as its preview
              // needs an image to hold the name.
              file.Image = _image != null ? (System.Drawing.Image)_image.Clone() : new System.Drawing.Bitmap(1, 1);

              // The old file is moved aside first and deleted only after Write returns, so if
              // Write throws the ".old" copy remains. For example, "C:\Pics\Trips.path" is kept as
              // "C:\Pics\Trips.old".
              string backup = System.IO.Path.ChangeExtension(pathFile, ".old");
              System.IO.File.Move(pathFile, backup);
              file.Write(pathFile);
              System.IO.File.Delete(backup);
            }
          }
          finally {
            file.Dispose();
          }
        }
        else {
          // With no ".path" file yet, a new one is created from the name and a clone of the image,
          // or a 1x1 bitmap if there is none.
          PathFile file = new PathFile(_name, _image != null ?
            (System.Drawing.Image)_image.Clone() : new System.Drawing.Bitmap(1, 1));
          try {
            file.Write(pathFile);
          }
          finally {
            file.Dispose();
          }
        }
      }
      catch (System.Exception ex) {
        // Any failure while writing is logged here and not rethrown.
        Logging.Log(this, new BaseInvalidOperationException(pathFilename, ex));
      }
    }



    ///////////////////////////////////////////////////////////////////////////
    // helpers
    ///////////////////////////////////////////////////////////////////////////



    private string pathFilename
    {
      get
      {
        // For example, folder "C:\Pics\Trips" gives "C:\Pics\Trips.path".
        return _folder + ".path";
      }
    }



    ///////////////////////////////////////////////////////////////////////////
    // apperance
    ///////////////////////////////////////////////////////////////////////////



    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.
        ComponentModel.ComponentResourceManager(typeof(EditFolderDialog));

      this.grpName = new System.Windows.Forms.GroupBox();
      this.txtName = new System.Windows.Forms.TextBox();
      this.grpImage = new System.Windows.Forms.GroupBox();
      this.lblHint = new System.Windows.Forms.Label();
      this.picPreview = new System.Windows.Forms.PictureBox();
      this.grpName.SuspendLayout();
      this.grpImage.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.picPreview)).BeginInit();
      this.SuspendLayout();
      // grpName
      this.grpName.Controls.Add(this.txtName);
      resources.ApplyResources(this.grpName, "grpName");
      this.grpName.Name = "grpName";
      this.grpName.TabStop = false;
      // txtName
      resources.ApplyResources(this.txtName, "txtName");
      this.txtName.Name = "txtName";
      this.txtName.TextChanged += new System.EventHandler(this.OnNameChanged);
      // grpImage
      this.grpImage.Controls.Add(this.lblHint);
      this.grpImage.Controls.Add(this.picPreview);
      resources.ApplyResources(this.grpImage, "grpImage");
      this.grpImage.Name = "grpImage";
      this.grpImage.TabStop = false;
      // lblHint
      resources.ApplyResources(this.lblHint, "lblHint");
      this.lblHint.Name = "lblHint";
      // picPreview
      resources.ApplyResources(this.picPreview, "picPreview");
      this.picPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.picPreview.Cursor = System.Windows.Forms.Cursors.Hand;
      this.picPreview.Name = "picPreview";
      this.picPreview.TabStop = false;
      this.picPreview.Click += new System.EventHandler(this.OnImageClicked);
      // $this
      resources.ApplyResources(this, "$this");
      this.Controls.Add(this.grpImage);
      this.Controls.Add(this.grpName);
      this.Cursor = System.Windows.Forms.Cursors.Default;
      this.Name = "EditFolderDialog";
      this.Controls.SetChildIndex(this.grpName, 0);
      this.Controls.SetChildIndex(this.grpImage, 0);
      this.grpName.ResumeLayout(false);
      this.grpName.PerformLayout();
      this.grpImage.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.picPreview)).EndInit();
      this.ResumeLayout(false);
    }
  }
}
