using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Brivelin.PlugIns.PsiTherm.Elements.SuperElements
{
  /// <summary>
  /// The 2D representation of a material area. It carries the area's properties, so a module
  /// symbol saved from these objects gives the material areas back.
  /// </summary>
  [Serializable]
  public class V2DSuperElementPoly : V2DPolygon
  {
    private SuperElementBaseProperties superProps;
    private Filled2DProperties fill2Dprops;

    public V2DSuperElementPoly(Poly2Ex poly, FillProperties fillProperties, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags, int priority)
      : base(poly, fillProperties, lineProperties, behaviorFlags, priority)
    {
    }

    public V2DSuperElementPoly(V2DSuperElementPoly source) : base(source)
    {
      superProps = source.superProps;
      fill2Dprops = source.fill2Dprops;
    }

    protected V2DSuperElementPoly(SerializationInfo info, StreamingContext context) : base(info, context)
    {
      superProps = (SuperElementBaseProperties)info.GetValue("superProps", typeof(SuperElementBaseProperties));
      fill2Dprops = (Filled2DProperties)info.GetValue("fill2Dprops", typeof(Filled2DProperties));
    }

    /// <summary>
    /// The material properties of the area.
    /// </summary>
    public SuperElementBaseProperties SuperProps
    {
      get { return superProps; }
      set { superProps = value; }
    }

    /// <summary>
    /// The 2D properties of the area.
    /// </summary>
    public Filled2DProperties Fill2Dprops
    {
      get { return fill2Dprops; }
      set { fill2Dprops = value; }
    }

    /// <summary>
    /// Makes a material area of the outer contour.
    /// </summary>
    public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
    {
      if (superProps == null || fill2Dprops == null || poly == null || poly.Contours.Count < 1)
        return base.CreateBaseObject(viewMan2D);
      Poly3 poly3 = new Poly3(poly.Contours[0]);
      poly3.RemoveDuplicates();
      return new SuperElementPoly(viewMan2D.ViewManDoc, true, viewMan2D.ViewManCtoWC(poly3), fill2Dprops, superProps);
    }

    public override object Clone()
    {
      return new V2DSuperElementPoly(this);
    }

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
      info.AddValue("superProps", superProps);
      info.AddValue("fill2Dprops", fill2Dprops);
    }
  }
}
