/*
 * A Vector3 used as a roof edge point; IsTyp tells whether the TypeID of its Info equals the given
 * type code.
 */
using System.Reflection;
using Torvolio.CyMath;

namespace Torvolio.CyRoof
{
  [DefaultMember("Item")]
  public partial class CyRoofEdge:Vector3
  {
    public CyRoofEdge(double x,double y,double z,object t):base(x,y,z,t)
    {
    }

    public bool IsTyp(int typ)
    {
      bool lReturnExpression = Info.TypeID==typ;
      System.GC.KeepAlive(this);
      return lReturnExpression;
    }
  }
}
