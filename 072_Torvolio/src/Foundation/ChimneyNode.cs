/*
 * Measures a chimney. Width, depth and height come straight from the chimney, which also supplies
 * two areas, the cross-section and the lateral surface. GetQuantities appends six labelled rows,
 * including both areas. CreateElementInfo exports eight features, and the area and volume it
 * formats are whatever the base measurement stored in those fields. The overridden labels name the
 * area "lateral" and the length "width".
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using System.Collections.Generic;

namespace Foundation
{
  //chimney
  internal class ChimneyNode : QuantityElement, IQuantityNode
  {
    /// <summary>
    /// Kept in a field so that CreateElementInfo can export it after GetQuantities.
    /// </summary>
    private double crossSectionArea;

    public ChimneyNode() : base(typeof(BaseChimney), typeof(BStory))
    {
      name = Torvolio.CaltaRa.ResourceHelper.GetString("strChimney");
    }

    /// <summary>
    /// Label used wherever the generic area expression is shown, for example in the base area and
    /// volume rows.
    /// </summary>
    public override string AreaExpression
    {
      get { return Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strLateralArea"); }
    }

    public override string LengthExpression
    {
      get
      {
        return Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strWidth");
      }
    }
    public override string DepthExpression
    {
      get { return Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strDepth"); }
    }

    /// <summary>
    /// Non-chimney input returns with nothing changed. The area result variable is reused: first
    /// for the cross-section, which is stored, then for the lateral area, which is only appended as
    /// a row.
    /// </summary>
    public override void GetQuantities(IBaseObject element)
    {
      var currentChimney = element as BaseChimney;
      if (currentChimney == null)
        return;
      base.GetQuantities(element);
      width = currentChimney.Width;
      depth = currentChimney.Depth;
      height = currentChimney.Height;
      var areaResult = currentChimney.GetAreaResult(BaseChimney.AreaType.CrossSection);
      crossSectionArea = areaResult.Area;
      areaResult = currentChimney.GetAreaResult(BaseChimney.AreaType.Lateral);

      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strIdentifier"), currentChimney.ItemDescription);
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strWidth"), CreateUnitFromValue(width, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strDepth"), CreateUnitFromValue(depth, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strHeight"), CreateUnitFromValue(height, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strCrossSectArea"), CreateUnitFromValue(crossSectionArea, Torvolio.PrilaZo.UnitType.Area, AddUnit));
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strLateralArea"), CreateUnitFromValue(areaResult.Area, Torvolio.PrilaZo.UnitType.Area, AddUnit));
    }

        /// <summary>
        /// Exports the type name, node name, width, depth, height, cross-section area, area and
        /// volume, in that order.
        /// </summary>
        public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
    {
      var detailInfo = new AnyBaseInformation();
      detailInfo.FeatureList.Add(Type.Name);
      detailInfo.FeatureList.Add(name);
      detailInfo.FeatureList.Add(CreateUnitFromValue(width, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(depth, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(height, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(crossSectionArea, Torvolio.PrilaZo.UnitType.Area, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(area, Torvolio.PrilaZo.UnitType.Area, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(volume, Torvolio.PrilaZo.UnitType.Volume, AddUnit));
      detInfList.Add(detailInfo);
    }

  }
}
