using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Serialization;
using Torvolio.PrilaZo.Attributes;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
  /// <summary>
  /// Mounting clamp description.
  /// </summary>
  [Serializable]
  [ClassVersion(2)]
  public class MountingClampItem : MountingSystemItem
  {
    #region private fields

    private bool                  _isEndClamp;

    /// <summary>
    /// Present in serialized data only from class version 2 onward, so it stays null when older
    /// data is read.
    /// </summary>
    private string                _moduleType;  // V2 ff.

    private const int             CurrentClassVersion = 2;

    #endregion

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="identifier">Name / identifier</param>
    public MountingClampItem(string identifier) : base(identifier)
    {
    }

    /// <summary>
    /// Copy constructor.
    /// </summary>
    /// <param name="source">The source to copy from</param>
    public MountingClampItem(MountingClampItem source) : base((MountingSystemItem)source)
    {
      // The base constructor has already copied the base values, so only the clamp's own two
      // fields are copied here.
      source.CopyTo(this);
    }

    /// <summary>
    /// Deserialization constructor.
    /// </summary>
    protected MountingClampItem(SerializationInfo info, StreamingContext context) : base(info, context)
    {
      // Every read sits inside one try whose catch swallows all exceptions, so a failed read
      // leaves this field and any later ones at their defaults and never stops deserialization.
      try
      {
        _isEndClamp = info.GetBoolean("isEndClamp");

        // added V2
        if (Util.GetCurrentClassVersion(GetType().FullName) >= 2)
          _moduleType = info.GetString("specialModules");
      }
      catch { }
    }

    /// <summary>
    /// Gets/sets if this is an end mounting clamp.
    /// </summary>
    public bool IsEndClamp
    {
      get { return _isEndClamp; }
      set { _isEndClamp = value; }
    }

    /// <summary>
    /// Gets/sets the name of the type of the modules the clamp can be used with.
    /// </summary>
    public string ModuleType
    {
      get { return _moduleType; }
      set { _moduleType = value; }
    }

    #region MountingSystemItem overrides

    /// <summary>
    /// Copies the values of this instance in the specified destination instance.
    /// </summary>
    /// <param name="destination">The destination object to copy to</param>
    public override void CopyValuesTo(MountingSystemItem destination)
    {
      if (null == destination)
        throw new BaseArgumentNullException("destination");
      // Destination and source are the same object instance → nothing to do
      if (destination == this)
        return;

      // A destination of another item type is left untouched without an error.
      MountingClampItem dest = destination as MountingClampItem;
      if (null == dest)
        return;

      CopyTo(dest);
      base.CopyValuesTo(dest);
    }

    /// <summary>
    /// Copies the values specified source instance to this instance.
    /// </summary>
    /// <param name="source">The source object to copy from</param>
    public override void CopyValuesFrom(MountingSystemItem source)
    {
      if (null == source)
        throw new BaseArgumentNullException("source");
      // Destination and source are the same object instance → nothing to do
      if (source == this)
        return;

      // A source of another item type is silently ignored rather than rejected.
      MountingClampItem _source = source as MountingClampItem;
      if (_source == null)
        return;
      // Delegates to the source's CopyValuesTo so both directions share one copy path and the same
      // null and self checks.
      _source.CopyValuesTo(this);
    }

    /// <summary>
    /// Creates a clone of the instance.
    /// </summary>
    /// <returns>Clone</returns>
    public override object Clone()
    {
      return new MountingClampItem(this);
    }

    /// <summary>
    /// Copies only the fields declared in this class; the base values are copied by the callers.
    /// </summary>
    private void CopyTo(MountingClampItem instance)
    {
      instance._isEndClamp = _isEndClamp;
      instance._moduleType = _moduleType;
    }
    #endregion // MountingSystemItem overrides

    #region ISerializable members

    /// <summary>
    /// Populates the serialization info with the data of this instance.
    /// </summary>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);

      // remark: do not change values in this method!
      info.AddValue("isEndClamp", _isEndClamp);
      // The key "specialModules" differs from the property name ModuleType; the deserialization
      // constructor reads this exact key, so both must change together or saved files stop loading
      // the value.
      info.AddValue("specialModules", _moduleType); // V2 ff.
    }
    #endregion
  }
}
