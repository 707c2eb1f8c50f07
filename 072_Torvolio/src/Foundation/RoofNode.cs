/*
 * Measures roofs. The total surface area comes from the roof's area result, and five kinds of roof
 * edge length are each summed from the polygons the roof returns for that kind. Each length that
 * the roof provides also appends its own labelled row, so GetQuantities adds two rows plus one per
 * such length, in a fixed order. CreateElementInfo exports the area and leaves a length column
 * empty when its value is zero or below.
 */
using System;
using System.Collections.Generic;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using Torvolio.CaltaRa.Model;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Roof;
using System.Linq;
using Torvolio.CyMath.Geo3D;

namespace Foundation
{
  internal class RoofNode : QuantityNode, IQuantityNode
  {
    /// <summary>
    /// Zero means the length was not provided or not computed; CreateElementInfo renders such
    /// values as empty strings.
    /// </summary>
    private double roofLength = 0;
    private double eavesLength = 0;
    private double wallPlinthLength = 0;
    private double kneewallLength = 0;
    private double baseLevelPlusGradientLength = 0;
    public RoofNode() : base(typeof(BaseRoofShape), typeof(BStory))
    {
      name = ResourceHelper.GetString("strRoofSingular");
    }
    /// <summary>
    /// Lets a subtype of roof element be registered with the same measuring logic.
    /// </summary>
    public RoofNode(Type type) : base(type, typeof(BStory)) //user roof class base
    {
      name = ResourceHelper.GetString("strRoofSingular");
    }

    /// <summary>
    /// The base measurement is skipped here, so length and volume are not read. Non-roof input
    /// leaves all fields as they were.
    /// </summary>
    public override void GetQuantities(Torvolio.CyCore.IBaseObject element)
    {
      var currentRoof = element as Torvolio.CaltaRa.Elements.BaseRoof;
      if (currentRoof == null)
        return;

      var surfArea = currentRoof.GetAreaResult();
      area = surfArea.Area;

      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strIdentifier"), name);
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strRoofArea"), CreateUnitFromValue(area, Torvolio.PrilaZo.UnitType.Area, AddUnit));

      roofLength = ComputeRoofLength(currentRoof, RoofLengthType.RoofLength);
      eavesLength = ComputeRoofLength(currentRoof, RoofLengthType.EavesLength);
      wallPlinthLength = ComputeRoofLength(currentRoof, RoofLengthType.WallPlinthLength);
      kneewallLength = ComputeRoofLength(currentRoof, RoofLengthType.KneewallLength);
      baseLevelPlusGradientLength = ComputeRoofLength(currentRoof, RoofLengthType.BaseLevelPlusGradientLength);
    }

    public override void CreateElementInfo(List<Torvolio.PlugIns.QuantitySurvey.BaseInformation.AnyBaseInformation> detInfList)
    {
      var detailInfo = new Torvolio.PlugIns.QuantitySurvey.BaseInformation.AnyBaseInformation();
      detailInfo.FeatureList.Add(Type.Name);
      detailInfo.FeatureList.Add(name);
      detailInfo.FeatureList.Add(CreateUnitFromValue(area, Torvolio.PrilaZo.UnitType.Area, AddUnit));
      // Keeps the column count fixed at eight while blanking missing lengths.
      detailInfo.FeatureList.Add(roofLength > 0 ? CreateUnitFromValue(roofLength, Torvolio.PrilaZo.UnitType.Length, AddUnit) : string.Empty);
      detailInfo.FeatureList.Add(eavesLength > 0 ? CreateUnitFromValue(eavesLength, Torvolio.PrilaZo.UnitType.Length, AddUnit) : string.Empty);
      detailInfo.FeatureList.Add(wallPlinthLength > 0 ? CreateUnitFromValue(wallPlinthLength, Torvolio.PrilaZo.UnitType.Length, AddUnit) : string.Empty);
      detailInfo.FeatureList.Add(kneewallLength > 0 ? CreateUnitFromValue(kneewallLength, Torvolio.PrilaZo.UnitType.Length, AddUnit) : string.Empty);
      detailInfo.FeatureList.Add(baseLevelPlusGradientLength > 0 ? CreateUnitFromValue(baseLevelPlusGradientLength, Torvolio.PrilaZo.UnitType.Length, AddUnit) : string.Empty);
      detInfList.Add(detailInfo);
    }

    /// <summary>
    /// Returns 0 when the roof is not a length provider or gives no result; in either case no row
    /// is appended.
    /// </summary>
    internal double ComputeRoofLength(Torvolio.CaltaRa.Elements.BaseRoof element, RoofLengthType type)
    {
      double lineLength = 0;
      if (element is Torvolio.CyCore.Quantities.ILengthProvider)
      {
        var lengthResult = (element as Torvolio.CyCore.Quantities.ILengthProvider).GetLengthResult(type);
        if (lengthResult == null)
          return lineLength;

        // Cast throws if any polygon is not a Poly3. Example: edge polylines of 4.5 and 3.0 give
        // 7.5.
        lineLength += lengthResult.Polygons.Cast<Poly3>().Sum(k => k.Length);

        // The resource key is "strRoof" plus the enum member name; for example, EavesLength gives
        // strRoofEavesLength.
        string resID = Enum.GetName(typeof(RoofLengthType), type);
        string roofTypeResID = Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strRoof" + resID);
        AppendElementInfo(roofTypeResID, CreateUnitFromValue(lineLength, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      }
      return lineLength;
    }
  }
}
