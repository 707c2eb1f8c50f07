/*
 * A plain cursor for picking an object: it draws with 2-pixel green lines, passes the zero vector
 * to the base 2D draw and records the last 3D point so callers can read it through Pos3D.
 */
using System.Drawing;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

using Torvolio.PrilaZo;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Cursors
{
  public class CursorChooseObject : CursorStandard
  {
    Vector3 pos3D = new Vector3();
    public CursorChooseObject ( Tool tool )
      : base ( tool , CursorStandard.CursorType.None )
    {
      if ( tool == null )
      {
        throw new BaseArgumentNullException( A.PP.L( 123872 ) ); // CursorChooseObject
      }

      this.lineWidth = 2;
      this.lineColor = Color.Green;
    }
    public override void Draw ( Graphics graphics , IViewMapGeo viewMap , Vector3 point )
    {
      base.Draw( graphics , viewMap , Vector3.zeroVector );
    }

    /// <summary>
    /// The point is stored before drawing, so Pos3D reflects this call.
    /// </summary>
    public override void Draw3D ( IViewMapGeo viewMap , Vector3 point )
    {
      this.pos3D = point;
      base.Draw3D( viewMap , this.pos3D );
    }

    public Vector3 Pos3D
    {
      get
      {
        return this.pos3D;
      }
    }
  }
}
