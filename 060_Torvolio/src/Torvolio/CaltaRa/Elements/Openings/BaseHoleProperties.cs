/*
 * Holds a hole's settings (hole type, contour shape, width, height and parapet height) and carries
 * them through dialog copies, serialization, config defaults and clones. The hole type is also
 * passed to the base constructor as the subtype, cast to int. CopyFieldsTo is the single
 * field-by-field copy, used by both the copy constructor and CopyValuesTo. ReadDefaults and
 * WriteDefaults share config keys; the enums are written as ints and read back by unboxing.
 * Serialization uses a separate set of keys, which GetObjectData and the serialization constructor
 * keep in step.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Openings
{
  /// <summary>Implements the standard properties of a hole.</summary>
  [Serializable]
  public class BaseHoleProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
  {
    /// <summary>
    /// Written to the config as its int value, with Rect as 0, Circle as 1 and Polygon as 2.
    /// Reordering or inserting members changes what saved defaults mean.
    /// </summary>
    public enum ContourType
    {
      Rect,
      Circle,
      Polygon
    }

    private HoleType holeType;
    private ContourType contourType;
    private double width;
    private double height;
    private double parapetHeight;
    /// <summary>
    /// A new hole is a 1.0 by 1.0 rectangle with a parapet height of 1.0.
    /// </summary>
    public BaseHoleProperties(HoleType holeType)
      : base(typeof(BaseHole), (int)holeType)
    {
      this.holeType = holeType;
      contourType = ContourType.Rect;
      width = 1.0;
      height = 1.0;
      parapetHeight = 1.0;
    }
    /// <summary>The copy constructor.</summary>
    /// <param name="source">A source object to be copied.</param>
    /// <exception cref="T:Torvolio.CyUtil.BaseArgumentException">If the argument is null.</exception>
    public BaseHoleProperties(BaseHoleProperties source)
      : base((BaseProperties)source)
    {
      if (source == null)
      {
        throw new BaseArgumentNullException("source", "Trying to initialize a 'BaseHoleProperties' object using a null reference.");
      }
      // The fields of this class, holeType included, come from CopyFieldsTo.
      source.CopyFieldsTo(this);
    }
    /// <summary>
    /// The keys must match GetObjectData exactly, and a missing key makes GetValue throw.
    /// </summary>
    protected BaseHoleProperties(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      holeType = (HoleType)info.GetValue("HoleType", typeof(HoleType));
      contourType = (ContourType)info.GetValue("ContourType", typeof(ContourType));
      width = (double)info.GetValue("Width", typeof(double));
      height = (double)info.GetValue("Height", typeof(double));
      parapetHeight = (double)info.GetValue("ParapetHeight", typeof(double));
    }
    /// <summary>
    /// The setter changes only this field and leaves the subtype given to the base constructor as
    /// it was.
    /// </summary>
    public HoleType HoleType
    {
      get
      {
        return holeType;
      }
      set
      {
        holeType = value;
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strContourShapeType", AssignablePropertyType.Double)]
    public ContourType ContourShape
    {
      get
      {
        return contourType;
      }
      set
      {
        contourType = value;
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strWidth", AssignablePropertyType.Double)]
    public double Width
    {
      get
      {
        return width;
      }
      set
      {
        width = value;
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strHeight", AssignablePropertyType.Double)]
    public double Height
    {
      get
      {
        return height;
      }
      set
      {
        height = value;
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strParapetHeight", AssignablePropertyType.Double)]
    public double ParapetHeight
    {
      get
      {
        return parapetHeight;
      }
      set
      {
        parapetHeight = value;
      }
    }
    /// <summary>Refreshes the supplied dialog data object with these values.
    /// </summary>
    /// <param name="destination">Reference to a dialog data object.</param>
    /// <exception cref="P:Torvolio.CyGUI.Base.CyDialogData.ArgumentException">If the supplied object is not of class 'BaseHoleProperties'. </exception>
    public override void CopyValuesTo(CyDialogData destination)
    {
      if (destination == null)
      {
        throw new BaseArgumentNullException("destination");
      }
      // Copying onto itself returns at once, before the type check, so a self copy never throws.
      if (object.ReferenceEquals(destination, this))
      {
        return;
      }
      BaseHoleProperties properties = destination as BaseHoleProperties;
      if (properties == null)
      {
        // Throws the standard ArgumentException here rather than BaseArgumentException.
        throw new ArgumentException("Parameter 'destination' is not of type 'BaseHoleProperties'.");
      }
      CopyFieldsTo(properties);
    }
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
      base.FireAddingDialogPages(eventArgs);
      base.FireAddedDialogPages(eventArgs);
      return true;
    }
    /// <summary>
    /// Each key is optional, and a missing option or null value keeps the current field. Returns
    /// false only when there is no config category, and then nothing changes.
    /// </summary>
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory configCategory = eventArgs.ConfigCategory;
      if (configCategory == null)
      {
        return false;
      }
      // Reads the key Type, the same key WriteDefaults stores the hole type under.
      CyConfigOption configOption = configCategory.Options["Type"];
      if ((object)configOption != null && configOption.Value != null)
      {
        // Converted back to HoleType by unboxing the value that WriteDefaults stored as an int.
        holeType = (HoleType)(object)configOption.Value;
      }
      configOption = configCategory.Options["ContourType"];
      if ((object)configOption != null && configOption.Value != null)
      {
        contourType = (ContourType)(object)configOption.Value;
      }
      configOption = configCategory.Options["Width"];
      if ((object)configOption != null && configOption.Value != null)
      {
        width = (double)(object)configOption.Value;
      }
      configOption = configCategory.Options["Height"];
      if ((object)configOption != null && configOption.Value != null)
      {
        height = (double)(object)configOption.Value;
      }
      configOption = configCategory.Options["ParapetHeight"];
      if ((object)configOption != null && configOption.Value != null)
      {
        parapetHeight = (double)(object)configOption.Value;
      }
      return true;
    }
    /// <summary>
    /// Writes under the keys ReadDefaults reads and skips any key whose option comes back null. The
    /// return value comes from PersistChanges on the category's configuration.
    /// </summary>
    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory configCategory = eventArgs.ConfigCategory;
      if (configCategory == null)
      {
        return false;
      }
      CyConfigOption cyConfigOption = configCategory.Options["Type", true];
      if (cyConfigOption != null)
      {
        // Both enums are written as ints, so the config holds plain numbers.
        cyConfigOption.Value = (int)holeType;
      }
      cyConfigOption = configCategory.Options["ContourType", true];
      if (cyConfigOption != null)
      {
        cyConfigOption.Value = (int)contourType;
      }
      cyConfigOption = configCategory.Options["Width", true];
      if (cyConfigOption != null)
      {
        cyConfigOption.Value = width;
      }
      cyConfigOption = configCategory.Options["Height", true];
      if (cyConfigOption != null)
      {
        cyConfigOption.Value = height;
      }
      cyConfigOption = configCategory.Options["ParapetHeight", true];
      if (cyConfigOption != null)
      {
        cyConfigOption.Value = parapetHeight;
      }
      return configCategory.Configuration.PersistChanges();
    }
    /// <summary>Creates a new object using the values in this object.
    /// </summary>
    /// <returns>Reference to the new object.</returns>
    public override object Clone()
    {
      // Goes through the copy constructor, so a clone is built like any other copy.
      return new BaseHoleProperties(this);
    }
    /// <summary>Populates a 'SerializationInfo' object with the data needed to serialize the target object.</summary>
    /// <param name="info">The 'SerializationInfo' to populate with data.</param>
    /// <param name="context">The destination for this serialization.</param>
    /// <exception cref="T:System.Security.SecurityException">If the caller doesn't have the 'SerializationFormatter' permission.</exception>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // Here the enums are added as enum values, not as the ints written to the config.
      base.GetObjectData(info, context);
      info.AddValue("HoleType", holeType);
      info.AddValue("ContourType", contourType);
      info.AddValue("Width", width);
      info.AddValue("Height", height);
      info.AddValue("ParapetHeight", parapetHeight);
    }
    /// <summary>
    /// Writes straight into the target's private fields. Both callers pass a non-null target: the
    /// copy constructor passes this, and CopyValuesTo has checked the destination.
    /// </summary>
    private void CopyFieldsTo(BaseHoleProperties target)
    {
      target.holeType = holeType;
      target.contourType = contourType;
      target.width = width;
      target.height = height;
      target.parapetHeight = parapetHeight;
    }
  }
}
