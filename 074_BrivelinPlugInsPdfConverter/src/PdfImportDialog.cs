/*
 * Lets the user choose which converted DXF page to use after a PDF conversion, then either import
 * it or save a copy. OnInitDialog reads the PdfImportData passed in as Data and fills the page
 * list when the converter produced more than one file. It enables the import button only if
 * PdfConverter.DxfImportMethod was found. The import button stores the chosen path in
 * DxfImportFile and closes with OK, after which PdfConverter does the import. Save As copies the
 * chosen file and leaves the dialog open. The combo index maps directly onto the OutputFileNames
 * index.
 */
using System;
using System.Windows.Forms;
using System.Resources;
using System.ComponentModel;

using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Update;


namespace Brivelin.PlugIns.PdfConverter
{
  /// <summary>
  /// Summary description for PdfImportDialog.
  /// </summary>
  public class PdfImportDialog : CyDialog
  {
    #region Fields

    private GroupBox grpPageSelect;
    private Label lblPage;
    private Label lblPageInfo;
    private Button btnDxfSaveAs;
    private Button btnDxfImport;
    private ComboBox cboPage;
    private readonly IContainer components;
    
    #endregion Fields

    #region Construction
    
    public PdfImportDialog() : base(DialogCreateFlags.SizeableWithSizeGrip)
    {
      InitializeComponent();
    }
    
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }
    
    #endregion Construction

    #region Overrides

    protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
    {
      PdfImportData importInfo = this.Data as PdfImportData;
      if (importInfo != null)
      {
        int filesCount = importInfo.OutputFileNames.Count;
        // With three files the list shows 1 / 3, 2 / 3 and 3 / 3, and index i selects
        // OutputFileNames[i]. With one file or none, the page controls are disabled and both
        // buttons fall back to index 0.
        if (filesCount > 1)
        {
          lblPageInfo.Text = string.Format(ResourceHelper.GetString("strPageInfo"), filesCount);
          lblPage.Enabled = true;
          cboPage.Enabled = true;
          for (int i = 1; i <= filesCount; i++)
          {
            cboPage.Items.Add(new PdfPageItem(i, filesCount));
          }
          cboPage.SelectedIndex = 0;
        }
        else
        {
          lblPage.Enabled = false;
          cboPage.Enabled = false;
        }
      }
      // init DXF-import button
      btnDxfImport.Enabled = (PdfConverter.DxfImportMethod != null);
      base.OnInitDialog (sender, e);
    }

    /// <summary>
    /// Guards against reentrant calls; while it is set, UpdateDialogData returns UpdateNotNeeded.
    /// </summary>
    private bool updatingDialogData = false;
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      if (updatingDialogData)
      {
        return UpdateDialogDataResult.UpdateNotNeeded;
      }

      PdfImportData importInfo = this.Data as PdfImportData;
      if (importInfo == null)
      {
        return UpdateDialogDataResult.NoChange;
      }
      updatingDialogData = true;

      UpdateDialogDataResult rslt;

      // No control values are written back to Data here; the result only reports whether the
      // update was confirmed (Updated) or cancelled (UpdateCanceled).
      if (updateDialogData)
      {
        rslt = UpdateDialogDataResult.Updated;
      }
      else
      {
        rslt = UpdateDialogDataResult.UpdateCanceled;
      }

      updatingDialogData = false;
      return rslt;
    }

    #endregion Overrides

    #region Event handling

    private void PdfImportDialog_Load(object sender, EventArgs e)
    {
      // Warns when the import button is disabled, which OnInitDialog does when no ImportFile
      // method was found; Save As stays available.
      if (!btnDxfImport.Enabled)
      {
        MessageBox.Show(ResourceHelper.GetString("msgNoDxfImport"), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
    }

    private void btnDxfImport_Click(object sender, EventArgs e)
    {
      PdfImportData importInfo = this.Data as PdfImportData;
      if (importInfo != null)
      {
        // Index 0 is read before any check, so the list has to hold at least one name;
        // PdfConverter shows the dialog only when it does.
        string outputFile = importInfo.OutputFileNames[0];
        // The combo index is used only while the page list is enabled and the index is in range;
        // for example, choosing 2 / 3 gives index 1, the second output file.
        if (cboPage.Enabled && (cboPage.SelectedIndex >= 0) && (cboPage.SelectedIndex < importInfo.OutputFileNames.Count))
        {
          outputFile = importInfo.OutputFileNames[cboPage.SelectedIndex];
        }

        // set DXF file
        importInfo.DxfImportFile = outputFile;
      }
      // Closing with OK returns control to PdfConverter, which then imports DxfImportFile.
      this.DialogResult = DialogResult.OK;
      this.Close();
    }

    private void btnDxfSaveAs_Click(object sender, EventArgs e)
    {
      // The writer is looked up with a .dxf file name only to set up the save dialog; nothing is
      // written through it.
      IWriter export = IOManager.IORegistry[CyFileType.Graphics2D].FindWriterByExtension("x.dxf");
      CySaveFileDialog fd = new CySaveFileDialog(CyFileType.Graphics2D, export);

      // Cancelling the save dialog returns before any file is touched.
      if (fd.ShowDialog(Torvolio.CyCore.Application.MDIWindow) != DialogResult.OK)
      {
        return;
      }
      try
      {
        PdfImportData importInfo = this.Data as PdfImportData;
        if (importInfo == null || importInfo.OutputFileNames.Count == 0)
        {
          return;
        }
        // get dxf file path
        string dxfFile = importInfo.OutputFileNames[0];
        if (cboPage.Enabled && (cboPage.SelectedIndex >= 0) && (cboPage.SelectedIndex < importInfo.OutputFileNames.Count))
        {
          dxfFile = importInfo.OutputFileNames[cboPage.SelectedIndex];
        }
        if (System.IO.File.Exists(dxfFile))
        {
          // The chosen name is forced to .dxf and an existing file is overwritten; for example,
          // plan.txt becomes plan.dxf. A missing source file is skipped without a message.
          string outFile = System.IO.Path.ChangeExtension(fd.ChosenFile, ".dxf");
          System.IO.File.Copy(dxfFile, outFile, true);
        }
      }
      catch(Exception ex)
      {
        // Copy errors are only logged; the user sees no message and the dialog stays open.
        Logging.Log(this, "btnDxfSaveAs_Click", ex, LoggingType.Error);
      }
    }
    #endregion      
    
    #region Form- und Controldesigner-Code
    
    /// <summary>
    /// Designer-generated layout. Texts, sizes and positions come from the form's resources through
    /// ApplyResources, and the Click and Load handlers are attached here.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PdfImportDialog));
      this.grpPageSelect = new System.Windows.Forms.GroupBox();
      this.cboPage = new System.Windows.Forms.ComboBox();
      this.lblPage = new System.Windows.Forms.Label();
      this.lblPageInfo = new System.Windows.Forms.Label();
      this.btnDxfSaveAs = new System.Windows.Forms.Button();
      this.btnDxfImport = new System.Windows.Forms.Button();
      this.grpPageSelect.SuspendLayout();
      this.SuspendLayout();
      // 
      // grpPageSelect
      // 
      this.grpPageSelect.Controls.Add(this.cboPage);
      this.grpPageSelect.Controls.Add(this.lblPage);
      this.grpPageSelect.Controls.Add(this.lblPageInfo);
      resources.ApplyResources(this.grpPageSelect, "grpPageSelect");
      this.grpPageSelect.Name = "grpPageSelect";
      this.grpPageSelect.TabStop = false;
      // 
      // cboPage
      // 
      this.cboPage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      resources.ApplyResources(this.cboPage, "cboPage");
      this.cboPage.Name = "cboPage";
      // 
      // lblPage
      // 
      resources.ApplyResources(this.lblPage, "lblPage");
      this.lblPage.Name = "lblPage";
      // 
      // lblPageInfo
      // 
      resources.ApplyResources(this.lblPageInfo, "lblPageInfo");
      this.lblPageInfo.Name = "lblPageInfo";
      // 
      // btnDxfSaveAs
      // 
      resources.ApplyResources(this.btnDxfSaveAs, "btnDxfSaveAs");
      this.btnDxfSaveAs.Name = "btnDxfSaveAs";
      this.btnDxfSaveAs.UseVisualStyleBackColor = true;
      this.btnDxfSaveAs.Click += new System.EventHandler(this.btnDxfSaveAs_Click);
      // 
      // btnDxfImport
      // 
      resources.ApplyResources(this.btnDxfImport, "btnDxfImport");
      this.btnDxfImport.Name = "btnDxfImport";
      this.btnDxfImport.UseVisualStyleBackColor = true;
      this.btnDxfImport.Click += new System.EventHandler(this.btnDxfImport_Click);
      // 
      // PdfImportDialog
      // 
      resources.ApplyResources(this, "$this");
      this.Controls.Add(this.btnDxfImport);
      this.Controls.Add(this.btnDxfSaveAs);
      this.Controls.Add(this.grpPageSelect);
      this.Name = "PdfImportDialog";
      this.Load += new System.EventHandler(this.PdfImportDialog_Load);
      this.Controls.SetChildIndex(this.grpPageSelect, 0);
      this.Controls.SetChildIndex(this.btnDxfSaveAs, 0);
      this.Controls.SetChildIndex(this.btnDxfImport, 0);
      this.grpPageSelect.ResumeLayout(false);
      this.grpPageSelect.PerformLayout();
      this.ResumeLayout(false);

    }
    #endregion
  }
}
