/*
 * Measures doors and openings. A door supplies its description, width, height, depth, area and
 * volume, while any opening appends labelled rows built from its opening width and height. The
 * measured element type comes from the constructor, so one class can serve several door types.
 * CreateElementInfo exports the values stored by the door branch; for an element that is only an
 * opening, those fields keep their earlier values.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using Torvolio.PlugIns.QuantitySurvey.Resources;
using System.Collections.Generic;

namespace Foundation
{
  internal class DoorNode : QuantityElement, IQuantityNode
  {
    /// <summary>
    /// Starts empty, so an opening that is not a door gets an empty identifier row and an empty
    /// export entry.
    /// </summary>
    private string itemDescription = string.Empty;

    public DoorNode(System.Type type) : base(type, typeof(Torvolio.CaltaRa.Model.BStory))
    {
      name = Torvolio.CaltaRa.ResourceHelper.GetString("strDoorSingular");
    }

    public override string LengthExpression
    {
      get
      {
        return Strings.strWidth;
      }
    }

    /// <summary>
    /// The two checks are independent: an element that is both a door and an opening runs both
    /// branches. The base measurement is not called here.
    /// </summary>
    public override void GetQuantities(IBaseObject element)
    {
      var currentDoor = element as BaseDoor;
      if (currentDoor != null)
      {
        itemDescription = currentDoor.ItemDescription;
        length = currentDoor.Width;
        height = currentDoor.Height;
        depth = currentDoor.Depth;
        area = currentDoor.GetArea();
        volume = currentDoor.GetVolume();
      }

      var bo = element as BaseOpening;
      if (bo != null)
      {
        var width = bo.OpeningWidth;
        var height = bo.OpeningHeight;
        var depth = bo.Depth;
        // The displayed area is opening width times height; for example, 1.0 by 2.1 gives 2.1.
        // These values are passed as raw ToString text with a unit type, not through
        // CreateUnitFromValue.
        var area = bo.OpeningHeight * bo.OpeningWidth;

        AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strIdentifier"), itemDescription);
        AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strWidth"), width.ToString(), UnitType.Length);
        AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strHeight"), height.ToString(), UnitType.Length);
        AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strDepth"), depth.ToString(), UnitType.Length);
        AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strArea"), area.ToString(), UnitType.Area);
      }
    }
    /// <summary>
    /// Exports seven features, with the door's width placed in the length slot.
    /// </summary>
    public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
    {
      var detailInfo = new AnyBaseInformation();
      detailInfo.FeatureList.Add(Type.Name);
      detailInfo.FeatureList.Add(itemDescription);
      detailInfo.FeatureList.Add(CreateUnitFromValue(length, UnitType.Length, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(height, UnitType.Length, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(depth, UnitType.Length, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(area, UnitType.Area, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(volume, UnitType.Volume, AddUnit));
      detInfList.Add(detailInfo);
    }
  }
}
