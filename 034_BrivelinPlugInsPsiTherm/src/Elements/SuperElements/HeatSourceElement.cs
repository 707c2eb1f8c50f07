/*
 * A closed heat-source polygon of a detail. The constructor stores its own copy of the given
 * HeatSourceProperties at the front of objectProps, HeatSourceProps reads that copy back by type,
 * and the tooltip appends its temperature. Clone and CloneUndo both build the copy through the
 * copy constructor.
 */
using System;
using System.Globalization;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Attributes;

namespace Brivelin.PlugIns.PsiTherm.Elements.SuperElements
{
  /// <summary>
  /// A heat source of a detail (f value calculation): a closed polygon whose edges are held at
  /// the temperature of its HeatSourceProperties.
  /// </summary>
  [Serializable]
  public class HeatSourceElement : BasePoly, IPsiThermElement
  {
    public HeatSourceElement(Document doc, bool viewSpecific, Poly3 poly, Filled2DProperties properties2D, HeatSourceProperties heatSourceProps)
      : base(doc, viewSpecific, poly, properties2D)
    {
      drawingPriority = 9;
      this.poly.Closed = true;
      // Clone() makes a new HeatSourceProperties, so later changes to the caller's heatSourceProps
      // object do not reach this element.
      objectProps.Insert(0, ((CyDialogData)heatSourceProps).Clone() as BaseProperties);
    }

    public HeatSourceElement(HeatSourceElement source) : base(source)
    {
    }

    protected HeatSourceElement(SerializationInfo info, StreamingContext context) : base(info, context)
    {
    }

    [AssignableProperty(typeof(ResourceHelper), "strHeatSource")]
    public HeatSourceProperties HeatSourceProps
    {
      get { return objectProps.GetTypedObject(typeof(HeatSourceProperties)) as HeatSourceProperties; }
    }

    public bool IsPartOfPsiTherm
    {
      get { return true; }
    }

    public bool NewCalculationIsNecessary
    {
      get { return true; }
    }

    public override string GetToolTipInfoObjectText()
    {
      string text = base.GetToolTipInfoObjectText();
      HeatSourceProperties props = HeatSourceProps;
      // The temperature is shown with one decimal in the user's culture, e.g. 20 gives "20.0 °C"
      // or "20,0 °C". With no properties found, the base text is returned unchanged.
      if (props != null)
        text += " " + props.Temperature.ToString("0.0", CultureInfo.CurrentCulture) + " °C";
      return text;
    }

    public override object Clone()
    {
      HeatSourceElement elem = new HeatSourceElement(this);
      // A fresh Guid makes the clone a separate object; CloneUndo below leaves out this step.
      elem.objectGuid = Guid.NewGuid();
      return elem;
    }

    public override object CloneUndo()
    {
      return new HeatSourceElement(this);
    }
  }
}
