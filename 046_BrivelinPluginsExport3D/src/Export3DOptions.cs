/*
 * Holds the settings of one 3D export and acts as the data of its options dialog. The caller sets
 * the file, format, writer and selection state for each export. The five choices of selection,
 * internals, lights and combining are the part that ReadDefaults and WriteDefaults keep in a
 * configuration category between sessions. The copy constructor and Clone both rely on
 * CopyValuesTo, so any new field also has to be added there.
 */
using System;

using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;

namespace Brivelin.Plugins.Export3D
{
  /// <summary>
  /// Options of one 3D export: what part of the scene goes into the file and how it is combined.
  /// The five choices are kept as dialog defaults; file, format and selection state are set by the
  /// caller for each export.
  /// </summary>
  [Serializable]
  public class Export3DOptions : CyDialogData, ICyDialogDefaultsProvider
  {
    /// <summary>
    /// These are set by the caller for each export and are never saved as defaults.
    /// </summary>
    private string fileName;
    private bool for3DView;
    private FileTypeDescription description;
    private IWriter writer;
    private bool hasSelection;
    private string logicalName;
    /// <summary>
    /// These are the five choices that are saved and restored under the option names used in
    /// ReadDefaults and WriteDefaults.
    /// </summary>
    private bool exportSelected;
    private bool exportInternals;
    private bool exportLights;
    private bool combineMaterials;
    private bool combineObjects;

    public Export3DOptions()
    {
    }

    /// <summary>
    /// The base class copies its own state first, and then CopyValuesTo copies every field of this
    /// class.
    /// </summary>
    public Export3DOptions(Export3DOptions source) : base(source)
    {
      source.CopyValuesTo(this);
    }

    public string FileName
    {
      get { return fileName; }
      set { fileName = value; }
    }

    /// <summary>
    /// The options come from a 3D view, so exporting only the selection can be offered.
    /// </summary>
    public bool For3DView
    {
      get { return for3DView; }
      set { for3DView = value; }
    }

    public FileTypeDescription Description
    {
      get { return description; }
      set { description = value; }
    }

    public IWriter Writer
    {
      get { return writer; }
      set { writer = value; }
    }

    public bool HasSelection
    {
      get { return hasSelection; }
      set { hasSelection = value; }
    }

    /// <summary>
    /// The name given to the exported root object.
    /// </summary>
    public string LogicalName
    {
      get { return logicalName; }
      set { logicalName = value; }
    }

    public bool ExportSelected
    {
      get { return exportSelected; }
      set { exportSelected = value; }
    }

    public bool ExportInternals
    {
      get { return exportInternals; }
      set { exportInternals = value; }
    }

    public bool ExportLights
    {
      get { return exportLights; }
      set { exportLights = value; }
    }

    public bool CombineMaterials
    {
      get { return combineMaterials; }
      set { combineMaterials = value; }
    }

    public bool CombineObjects
    {
      get { return combineObjects; }
      set { combineObjects = value; }
    }

    public override string DialogTitle
    {
      get
      {
        // The resource string is used as a format string, with the format's description filled in,
        // or an empty string when there is none.
        return string.Format(ResourceHelper.GetString("strExportOptionsTitle"),
                             description != null ? description.Description : string.Empty);
      }
    }

    public override Type DialogType
    {
      get { return typeof(Export3DOptionsDialog); }
    }

    public override void CopyValuesTo(CyDialogData destination)
    {
      if (destination == null)
        throw new BaseArgumentNullException("destination");
      // Copying onto itself does nothing.
      if (ReferenceEquals(destination, this))
        return;
      // A destination of any other CyDialogData type raises an exception instead of being only
      // partly filled.
      Export3DOptions d = destination as Export3DOptions;
      if (d == null)
        throw new BaseArgumentException("Parameter has not type 'Export3DOptions'.", "destination");
      d.fileName = fileName;
      d.for3DView = for3DView;
      d.description = description;
      // Only the reference to the writer is assigned, so the copy and the source share the same
      // writer.
      d.writer = writer;
      d.hasSelection = hasSelection;
      d.logicalName = logicalName;
      d.exportSelected = exportSelected;
      d.exportInternals = exportInternals;
      d.exportLights = exportLights;
      d.combineMaterials = combineMaterials;
      d.combineObjects = combineObjects;
    }

    public override object Clone()
    {
      // The clone goes through the copy constructor, so it holds exactly what CopyValuesTo copies.
      return new Export3DOptions(this);
    }

    /// <summary>
    /// Reads the five choices; a missing category or option leaves the current value.
    /// </summary>
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory cat = eventArgs.ConfigCategory;
      // Without a category, the method returns false and leaves every value as it was.
      if (cat == null)
        return false;
      exportSelected = ReadOption(cat, "ExportSelected", exportSelected);
      exportInternals = ReadOption(cat, "ExportInternals", exportInternals);
      exportLights = ReadOption(cat, "ExportLights", exportLights);
      combineMaterials = ReadOption(cat, "CombineMaterials", combineMaterials);
      combineObjects = ReadOption(cat, "CombineObjects", combineObjects);
      return true;
    }

    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory cat = eventArgs.ConfigCategory;
      if (cat == null)
        return false;
      // Every option is written with the true argument, whereas ReadOption uses the one-argument
      // indexer and accepts a null result. The option names here must stay the same as those in
      // ReadDefaults.
      cat.Options["ExportSelected", true].Value = exportSelected;
      cat.Options["ExportInternals", true].Value = exportInternals;
      cat.Options["ExportLights", true].Value = exportLights;
      cat.Options["CombineMaterials", true].Value = combineMaterials;
      cat.Options["CombineObjects", true].Value = combineObjects;
      return true;
    }

    private static bool ReadOption(CyConfigCategory cat, string name, bool current)
    {
      CyConfigOption option = cat.Options[name];
      // Only a boxed bool is accepted; for example, an option holding the string "true" leaves the
      // current value unchanged.
      return (option != null && option.Value is bool) ? (bool)option.Value : current;
    }
  }
}
