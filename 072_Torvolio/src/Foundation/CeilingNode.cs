/*
 * Measures a ceiling slab and its layers. Net area is the contour area minus each opening's outer
 * rectangle, volume is that net area times the slab thickness, and every layout layer gets its own
 * volume and description row. GetQuantities fills the fields and layerInfo. CreateElementInfo
 * later appends those layer features after the ceiling's own five values, so its output reflects
 * the most recent GetQuantities call.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using System;
using System.Collections.Generic;

namespace Foundation
{
  //ceiling class
  internal class CeilingNode : QuantityElement, IQuantityNode
  {
    /// <summary>
    /// Scratch fields overwritten for each layer in the loop; after GetQuantities they hold the
    /// last layer's values.
    /// </summary>
    private IAECMaterial layerMaterial;
    private string layerName;
    private string layerDescription;
    private double layerWidth;
    private double layerVolume;

    /// <summary>
    /// A flat list of five features per layer, each group starting with the marker ceilLayer. It is
    /// cleared on every measurement, so layers of an earlier ceiling do not accumulate.
    /// </summary>
    internal AnyBaseInformation layerInfo = new AnyBaseInformation();

    public CeilingNode() : base(typeof(BaseCeiling), typeof(BStory))
    {
      name = Torvolio.CaltaRa.ResourceHelper.GetString("strCeilingSingular");
    }

    public override void GetQuantities(IBaseObject element)
    {
      var currentCeiling = element as BaseCeiling;
      if (currentCeiling == null)
        return;

      base.GetQuantities(element);

      height = currentCeiling.Thickness;
      area = currentCeiling.Contour.Area;
      // Example: a contour of 20 m² with one opening whose outer rectangle is 2 m² gives an area
      // of 18; with a thickness of 0.2 the volume is 3.6.
      foreach (BaseOpening op in currentCeiling.Openings)
        area -= op.GetArea(BaseOpening.OpeningContourType.ExtRec);

      volume = area * currentCeiling.Thickness;
      layerInfo.FeatureList.Clear();
      var layoutCount = currentCeiling.Layout.Layers.Count;
      // A ceiling without layers stops here with area and volume set, but no rows appended and
      // volumeFormula left as it was.
      if (layoutCount <= 0)
        return;

      // The opening bracket is only needed when several layer widths are summed.
      string formula = layoutCount > 1 ? "(" : "";
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strIdentifier"), currentCeiling.ItemDescription);
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strArea"),
        CreateUnitFromValue(area, Torvolio.PrilaZo.UnitType.Area, AddUnit));
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strThickness"),
        CreateUnitFromValue(height, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strVolume"),
        CreateUnitFromValue(volume, Torvolio.PrilaZo.UnitType.Volume, AddUnit));
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strMaterial"), "");
      for (var i = 0; i < layoutCount; i++)
      {
        layerName = currentCeiling.Layout.Layers[i].Name;
        layerMaterial = currentCeiling.Layout.Layers[i].Material;
        layerWidth = currentCeiling.Layout.Layers[i].Width;
        // Each layer's volume uses the net area and that layer's own width, so the layer volumes
        // add up to the total only when the widths add up to the thickness.
        layerVolume = area * layerWidth;

        layerDescription = layerName + " / " + layerMaterial.Name + " (";
        layerDescription += Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strThickness") + " = ";
        layerDescription += CreateUnitFromValue(layerWidth, Torvolio.PrilaZo.UnitType.Length, AddUnit) + " / ";
        layerDescription += Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strVolume") + " = ";
        layerDescription += CreateUnitFromValue(layerVolume, Torvolio.PrilaZo.UnitType.Volume, AddUnit) + ")";
        AppendElementInfo("", layerDescription);

        formula += CreateUnitFromValue(layerWidth, Torvolio.PrilaZo.UnitType.Length, AddUnit);
        // With one layer the formula reads "w x (areaFormula)"; with two it reads "(w1 + w2) x
        // (areaFormula)", with a plus between layers and a closing bracket after the last.
        formula += (layoutCount == 1) ? " x " : (i < layoutCount - 1) ? " + " : ") x ";

        var detailInfo = new AnyBaseInformation();
        detailInfo.FeatureList.Add("ceilLayer");
        detailInfo.FeatureList.Add(layerName);
        detailInfo.FeatureList.Add(layerMaterial.Name);
        detailInfo.FeatureList.Add(CreateUnitFromValue(layerWidth, Torvolio.PrilaZo.UnitType.Length, AddUnit));
        detailInfo.FeatureList.Add(CreateUnitFromValue(layerVolume, Torvolio.PrilaZo.UnitType.Volume, AddUnit));
        layerInfo.FeatureList.AddRange(detailInfo.FeatureList);
      }
      volumeFormula = formula + "(" + areaFormula + ")";
    }

    /// <summary>
    /// Exports the five ceiling features followed by every layer group collected in GetQuantities.
    /// </summary>
    public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
    {
      var detailInfo = new AnyBaseInformation();
      detailInfo.FeatureList.Add(Type.Name);
      detailInfo.FeatureList.Add(name);
      detailInfo.FeatureList.Add(CreateUnitFromValue(area, Torvolio.PrilaZo.UnitType.Area, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(height, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(volume, Torvolio.PrilaZo.UnitType.Volume, AddUnit));
      detailInfo.FeatureList.AddRange(layerInfo.FeatureList);
      detInfList.Add(detailInfo);
    }
  }
}
