/*
 * Base for measured building parts, adding a depth to the shared length, height, area and volume.
 * Its CreateElementInfo appends length, height and depth rows, then lets the base add a name row,
 * and finally exports seven features as one detail entry.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;

namespace Torvolio.PlugIns.QuantitySurvey.QuantityElements
{
  public abstract class QuantityElement : QuantityNode
  {
    /// <summary>
    /// Depth of the element
    /// </summary>
    protected double depth;

    protected QuantityElement(Type e, Type f) : base(e, f)
    {
    }

    /// <summary>
    /// Row order is length, height and depth, then the name row from the base. The labels for
    /// length and depth come from the overridable expressions, so subclasses can rename them
    /// without changing this method.
    /// </summary>
    public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
    {
      var detailInfo = new ElementInfo(LengthExpression, CreateUnitFromValue(length, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      OutDataList.Add(detailInfo);

      detailInfo = new ElementInfo(ResourceHelper.GetString("strHeight"), CreateUnitFromValue(height, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      OutDataList.Add(detailInfo);

      detailInfo = new ElementInfo(DepthExpression, CreateUnitFromValue(depth, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      OutDataList.Add(detailInfo);

      base.CreateElementInfo(detInfList);

      var anyInfo = new AnyBaseInformation();
      anyInfo.FeatureList.Add(Type.Name);
      anyInfo.FeatureList.Add(name);
      anyInfo.FeatureList.Add(CreateUnitFromValue(length, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      anyInfo.FeatureList.Add(CreateUnitFromValue(height, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      anyInfo.FeatureList.Add(CreateUnitFromValue(depth, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      anyInfo.FeatureList.Add(CreateUnitFromValue(area, Torvolio.PrilaZo.UnitType.Area, AddUnit));
      anyInfo.FeatureList.Add(CreateUnitFromValue(volume, Torvolio.PrilaZo.UnitType.Volume, AddUnit));
      detInfList.Add(anyInfo);
    }

    public double Height
    {
      get { return height; }
    }

    public double Length
    {
      get { return length; }
    }

    public double Depth
    {
      get { return depth; }
    }

    public virtual string ElementName { get; set; }

  }
}
