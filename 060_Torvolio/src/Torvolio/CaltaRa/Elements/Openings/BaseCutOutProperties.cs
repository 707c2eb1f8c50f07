/*
 * Holds a cut-out's editable settings (width, depth, an auto-height flag, height and parapet
 * height) and moves them between dialog copies, the serialization stream, configuration defaults
 * and clones. Every path works on the same five fields, and CopyFieldsTo is the one place that
 * copies them from one instance to another, used by both the copy constructor and CopyValuesTo.
 * ReadDefaults and WriteDefaults use the same config key names, so values written by one are found
 * by the other. Serialization uses its own set of keys, and GetObjectData and the serialization
 * constructor must keep those in step.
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
  /// <summary>Implements the standard properties of a cut-out.</summary>
  [Serializable]
  public class BaseCutOutProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
  {
    private double width;
    private double depth;
    private bool autoHeight;
    private double height;
    private double parapetHeight;
    /// <summary>
    /// Passes subtype 0 to the base. The values set here stay in force when ReadDefaults finds no
    /// config category or no value for a key, so a fresh cut-out is 0.2 wide and 0.1 deep until
    /// defaults are read.
    /// </summary>
    public BaseCutOutProperties()
      : base(typeof(BaseCutOut), 0)
    {
      width = 0.2;
      depth = 0.1;
      autoHeight = true;
      height = 1.0;
      parapetHeight = 1.0;
    }
    /// <summary>The copy constructor.</summary>
    /// <param name="source">A source object to be copied.</param>
    /// <exception cref="T:Torvolio.CyUtil.BaseArgumentException">If the argument is null.</exception>
    public BaseCutOutProperties(BaseCutOutProperties source)
      : base((BaseProperties)source)
    {
      if (source == null)
      {
        throw new BaseArgumentNullException("source", "Trying to initialize a 'BaseCutOutProperties' object using a null reference.");
      }
      // Copies only the five fields declared in this class. CopyValuesTo uses the same helper, so
      // both paths stay in step when a field is added.
      source.CopyFieldsTo(this);
    }
    /// <summary>
    /// The keys read here must match the ones GetObjectData writes. SerializationInfo.GetValue
    /// throws when a key is absent, so a stream that lacks any one of the five values cannot be
    /// loaded.
    /// </summary>
    protected BaseCutOutProperties(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      width = (double)info.GetValue("Width", typeof(double));
      depth = (double)info.GetValue("Depth", typeof(double));
      autoHeight = (bool)info.GetValue("AutoHeight", typeof(bool));
      height = (double)info.GetValue("Height", typeof(double));
      parapetHeight = (double)info.GetValue("ParapetHeight", typeof(double));
    }
    /// <summary>
    /// The setters accept any value, including zero or negative sizes; nothing in this class checks
    /// ranges.
    /// </summary>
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
    [AssignableProperty(typeof(ResourceHelper), "strDepth", AssignablePropertyType.Double)]
    public double Depth
    {
      get
      {
        return depth;
      }
      set
      {
        depth = value;
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strAutoHeight", AssignablePropertyType.Boolean)]
    public bool AutoHeight
    {
      get
      {
        return autoHeight;
      }
      set
      {
        autoHeight = value;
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
    /// <exception cref="P:Torvolio.CyGUI.Base.CyDialogData.ArgumentException">If the supplied object is not of class 'BaseCutOutProperties'. </exception>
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
      // A destination of any other CyDialogData type is rejected rather than partly filled. An
      // instance of a subclass passes the as cast and receives these five fields.
      BaseCutOutProperties properties = destination as BaseCutOutProperties;
      if (properties == null)
      {
        throw new BaseArgumentException("Parameter 'destination' is not of type 'BaseCutOutProperties'.");
      }
      // Only this class's fields are copied here; this method makes no base call.
      CopyFieldsTo(properties);
    }
    /// <summary>
    /// Adds no pages of its own. It raises the adding event and then the added event with one
    /// shared args object, so listeners can contribute pages, and it always returns true.
    /// </summary>
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
      base.FireAddingDialogPages(eventArgs);
      base.FireAddedDialogPages(eventArgs);
      return true;
    }
    /// <summary>
    /// Each key is optional: a missing option or a null value leaves that field as it is, so keys
    /// that are absent keep the constructor defaults on a fresh object. Returns false only when
    /// there is no config category, and in that case no field changes.
    /// </summary>
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory configCategory = eventArgs.ConfigCategory;
      if (configCategory == null)
      {
        return false;
      }
      CyConfigOption configOption = configCategory.Options["Width"];
      if ((object)configOption != null && configOption.Value != null)
      {
        // The stored value is unboxed straight to double, so it must have been stored as a double,
        // which is what WriteDefaults does.
        width = (double)(object)configOption.Value;
      }
      configOption = configCategory.Options["Depth"];
      if ((object)configOption != null && configOption.Value != null)
      {
        depth = (double)(object)configOption.Value;
      }
      configOption = configCategory.Options["AutoHeight"];
      if ((object)configOption != null && configOption.Value != null)
      {
        autoHeight = (bool)(object)configOption.Value;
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
    /// Writes all five fields under the keys ReadDefaults reads, using the two-argument indexer,
    /// and skips any key for which that indexer returns null. The return value comes from
    /// PersistChanges on the category's configuration, not from the individual writes.
    /// </summary>
    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory configCategory = eventArgs.ConfigCategory;
      if (configCategory == null)
      {
        return false;
      }
      CyConfigOption cyConfigOption = configCategory.Options["Width", true];
      if (cyConfigOption != null)
      {
        cyConfigOption.Value = width;
      }
      cyConfigOption = configCategory.Options["Depth", true];
      if (cyConfigOption != null)
      {
        cyConfigOption.Value = depth;
      }
      cyConfigOption = configCategory.Options["AutoHeight", true];
      if (cyConfigOption != null)
      {
        cyConfigOption.Value = autoHeight;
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
      // Goes through the copy constructor, so a clone is built exactly like any copy made from an
      // existing instance.
      return new BaseCutOutProperties(this);
    }
    /// <summary>Populates a 'SerializationInfo' object with the data needed to serialize the target object.</summary>
    /// <param name="info">The 'SerializationInfo' to populate with data.</param>
    /// <param name="context">The destination for this serialization.</param>
    /// <exception cref="T:System.Security.SecurityException">If the caller doesn't have the 'SerializationFormatter' permission.</exception>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // Base data is written first. The five keys have the same names as the config keys, but they
      // live in the serialization stream.
      base.GetObjectData(info, context);
      info.AddValue("Width", width);
      info.AddValue("Depth", depth);
      info.AddValue("AutoHeight", autoHeight);
      info.AddValue("Height", height);
      info.AddValue("ParapetHeight", parapetHeight);
    }
    /// <summary>
    /// Writes straight into the target's private fields, which C# allows between instances of the
    /// same class. The target must not be null; the copy constructor passes this, and CopyValuesTo
    /// has already checked the destination.
    /// </summary>
    private void CopyFieldsTo(BaseCutOutProperties target)
    {
      target.width = width;
      target.depth = depth;
      target.autoHeight = autoHeight;
      target.height = height;
      target.parapetHeight = parapetHeight;
    }
  }
}
