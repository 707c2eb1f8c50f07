/*
 * A Vector3 that stores a drag point's distance in x, overhang in y and angle in z, with its type
 * kept in Tag as the enum's numeric value wrapped in a DoubleObject.
 */
using System.Reflection;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyRoof
{
  [DefaultMember("Item")]
  public class CyRoofDragPoint:Vector3
  {
    public CyRoofDragPoint(double distanceX,double overhangY,double angle,eCyRoofDragPointType type)
    {
      x = distanceX;
      y = overhangY;
      z = angle;
      base.Tag = new DoubleObject((double) type);
    }

    public double DistanceX
    {
      get{return x;}
    }

    public double OverhangY
    {
      get{return y;}
    }

    public double Angle
    {
      get{return z;}
    }
  }
}
