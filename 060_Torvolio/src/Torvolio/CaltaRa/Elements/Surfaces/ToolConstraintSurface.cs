/*
 * Constrains a tool point onto a plane through ToolConstraintPlane. When the tool started in a top
 * view, the original z is put back, so only x and y follow the plane; null points are rejected.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;


namespace Torvolio.CaltaRa.Elements.Surfaces
{
    public class ToolConstraintSurface : ToolConstraintPlane
    {
        public ToolConstraintSurface( Plane plane ) : base( plane ){}

        public override bool ConstrainPoint( Tool tool, ref Vector3 point )
        {
            if( point != null )
            {
                double zBackup = point.z;

                if( base.ConstrainPoint( tool, ref point ) )
                {
                    if( tool.StartViewMap.ViewMan is ViewManTopView )
                        point.z = zBackup;

                    return true;
                }
            }

            return false;
        }
    }
}
