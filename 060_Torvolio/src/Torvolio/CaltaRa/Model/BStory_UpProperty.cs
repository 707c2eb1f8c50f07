/*
 * Links a wall read from a file to the storey's rooms. Each segment of its right face, then of its
 * left face, starts a ring trace, and each closed ring is attached to the room with the same
 * contour or to a new one. Dormer walls are skipped. Bearers and strip foundations get no ring
 * tracing but still have their inner material IDs rebuilt.
 */
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Quantities;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;

namespace Torvolio.CaltaRa.Model
{
	partial class BStory
    {
        public void LoadedWall(BaseWall wall)
        {
            if (wall == null)
            {
                throw new BaseArgumentNullException("wall");
            }

            if (wall.IsDormerWall)
            {
                return;
            }

            if (wall as BaseBearer == null && wall as BaseStripFoundation == null)
            {
                WallSegmentList wallSegments1 = new WallSegmentList();
                WallSegmentList wallSegments2 = new WallSegmentList();

                for (int i = 0; i < wall.WallSides[(int)WallFaceLocation.Right].Segments.Count; i++)
                {
                    Poly2 outerContour = new Poly2();

                    // The two faces use separate segment lists, and each trace resets its list.
                    if (ContourFormedFromWall(wall, i, WallFaceLocation.Right, outerContour, wallSegments1) == true)
                    {
                        AssignToRoom(outerContour, wallSegments1);
                    }
                }

                for (int i = 0; i < wall.WallSides[(int)WallFaceLocation.Left].Segments.Count; i++)
                {
                    Poly2 outerContour = new Poly2();

                    if (ContourFormedFromWall(wall, i, WallFaceLocation.Left, outerContour, wallSegments2) == true)
                    {
                        AssignToRoom(outerContour, wallSegments2);
                    }
                }
            }

            wall.ReconstructInnerMatIDs();
        }
    }
}
