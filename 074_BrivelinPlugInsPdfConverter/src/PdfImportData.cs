/*
 * Carries one conversion's state between PdfLoader, PdfImportDialog and PdfConverter: the source
 * PDF path, the DXF files the converter produced, and the DXF path the user chose to import. As
 * CyDialogData it names PdfImportDialog as its dialog type. The copy constructor, Clone and
 * CopyValuesTo all go through CopyDataTo to copy values. Serialization writes and reads only the
 * file name.
 */
using System;
using System.Collections.Specialized;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PdfConverter
{
  /// <summary>
  /// Summary description for PdfImportData.
  /// </summary>
	[Serializable]
  public class PdfImportData : CyDialogData, ICloneable
	{
    #region Fields

    private string myFileName;
    /// <summary>
    /// Readonly and handed out by OutputFileNames, so callers add to this same collection; copies
    /// refill it rather than replace it.
    /// </summary>
    private readonly StringCollection myOutputFiles = new StringCollection();
    /// <summary>
    /// Null until the dialog's import button sets it; PdfConverter imports only when it is
    /// non-empty.
    /// </summary>
    private string myDxfFile;

    #endregion Fields

    #region Constructors

    public PdfImportData() : base()
    {
      this.myFileName = string.Empty;
    }

    public PdfImportData(PdfImportData source) : base(source)
    {
      if (source == null)
      {
        throw new BaseArgumentNullException("source");
      }
      source.CopyDataTo(this);
    }

    /// <summary>
    /// Restores only FileName, so the output list starts empty and DxfImportFile starts null.
    /// </summary>
    protected PdfImportData(SerializationInfo info, StreamingContext context) : base()
    {
      this.myFileName = info.GetString("FileName");
    }

    #endregion Constructors

    #region Public properties

    public override string DialogTitle
    {
      get { return ResourceHelper.GetString("strPdfImportData"); }
    }

    public string FileName
    {
      get { return this.myFileName; }
      set
      {
        this.myFileName = value;
      }
    }

    public StringCollection OutputFileNames
    {
      get { return this.myOutputFiles; }
    }

    public string DxfImportFile
    {
      get { return this.myDxfFile; }
      set { this.myDxfFile = value; }
    }
    #endregion

    #region Overrides

    public override Type DialogType
    {
      get { return typeof (PdfImportDialog); }
    }

    public override void CopyValuesTo(CyDialogData destination)
    {
      if (object.ReferenceEquals(destination, null))
      {
        throw new BaseArgumentNullException("destination");
      }
      // Copying onto itself returns early, which keeps CopyDataTo from clearing the very list it
      // is about to read.
      if (object.ReferenceEquals(destination, this))
      {
        return;
      }
      PdfImportData p = destination as PdfImportData;
      if (p == null)
      {
        throw new BaseArgumentException("Parameter has not type 'PdfImportData'.", "destination");
      }
      CopyDataTo(p);
    }

    public override object Clone()
    {
      return new PdfImportData(this);
    }

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData (info, context);
      info.AddValue("FileName", this.myFileName);
    }

    private void CopyDataTo(PdfImportData destination)
    {
      destination.myFileName = this.myFileName;
      // Replaces the destination's names with this instance's names.
      destination.myOutputFiles.Clear();
      // Strings are immutable, so copying their references still gives two independent lists.
      foreach(string str in this.myOutputFiles)
      {
        destination.myOutputFiles.Add(str);
      }
      destination.myDxfFile = this.myDxfFile;
    }
    #endregion
  }
}
