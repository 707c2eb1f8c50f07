using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.SuperElements
{
  /// <summary>
  /// The properties of a heat source of an f value calculation: its temperature, and the number
  /// it got in the last mesh (-1: not part of it).
  /// </summary>
  [Serializable]
  public class HeatSourceProperties : BaseProperties, ICloneable, ISerializable, ICyDialogPageProvider
  {
    private double temperature = 20.0;

    [NonSerialized]
    private int usedNumber = -1;

    public HeatSourceProperties(Type baseObjectType, int subType)
      : base(baseObjectType, subType)
    {
    }

    public HeatSourceProperties(HeatSourceProperties source)
      : base(source)
    {
      temperature = source.temperature;
      usedNumber = source.usedNumber;
    }

    protected HeatSourceProperties(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      temperature = info.GetDouble("temperature");
      usedNumber = -1;
    }

    /// <summary>
    /// The temperature of the heat source [°C].
    /// </summary>
    public double Temperature
    {
      get { return temperature; }
      set { temperature = value; }
    }

    /// <summary>
    /// The number of the heat source in the last mesh; -1 if it took no part.
    /// </summary>
    public int UsedNumber
    {
      get { return usedNumber; }
      set { usedNumber = value; }
    }

    public override void CopyValuesTo(CyDialogData destination)
    {
      if (destination == null)
      {
        throw new BaseArgumentNullException("destination");
      }
      if (destination == this)
      {
        return;
      }
      HeatSourceProperties target = (HeatSourceProperties)destination;
      base.CopyValuesTo(destination);
      target.temperature = temperature;
    }

    public override object Clone()
    {
      return new HeatSourceProperties(this);
    }

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
      info.AddValue("temperature", temperature);
    }

    public bool AddDialogPages(CyDialogPageArgs args)
    {
      AddDialogPagesEventArgs addDialogPagesEventArgs = new AddDialogPagesEventArgs(args);
      this.FireAddingDialogPages(addDialogPagesEventArgs);
      this.FireAddedDialogPages(addDialogPagesEventArgs);
      return true;
    }
  }
}
