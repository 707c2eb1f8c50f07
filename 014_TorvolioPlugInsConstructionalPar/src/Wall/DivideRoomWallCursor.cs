/*
 * Shows a dividing wall while DivideRoomWallTool places it, from the tool's start point to the
 * current point. Draw builds a 2D wireframe of two opposite quads. Draw3D builds a two-faced
 * geometry node reaching the story top and hands it to the base cursor. Both do nothing until the
 * tool has at least one point, and Draw3D reads the points Draw stored in fields.
 */
using System;
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    public class DivideRoomWallCursor : Cursor
    {
        /// <summary>
        /// These are the points last used by Draw. Draw3D reuses them and fills them from the tool
        /// only while they are still null.
        /// </summary>
        private Vector3 firstPoint;
        private Vector3 secondPoint;
        /// <summary>
        /// One GUID per cursor, given to every geometry node this cursor creates.
        /// </summary>
        private Guid wallGuid;

        public DivideRoomWallCursor(Tool Tool) :
            base(Tool)
        {
            firstPoint = null;
            secondPoint = null;
            wallGuid = Guid.NewGuid();
        }
        private void XorDrawingEdge(GdiXorDrawing xorDrawing, IViewMapGeo viewMap,
            DivideRoomWallTool wallTool, Vector2 p1, Vector2 p2)
        {
        }
        private void CreateWall3D(DivideRoomWallTool wallTool, Vector3 actPoint, Vector3 actPoint3)
        {
            double height = actPoint.z;
            // This is the height to the story top, so the face tops land at StoryLevel +
            // StoryHeight whatever the base z. For example, level 0, story height 2.5 and base 0.5
            // give 2.0.
            double maxHeight = wallTool.StoryLevel + wallTool.StoryHeight - height;

            IGeometryNode geometry;
            if (Cursor3D == null)
            {
                geometry = SceneManager.CreateGeometryNode();
                geometry.GUID = wallGuid;
            }
            else
            {
                geometry = Cursor3D as IGeometryNode;
                // An existing Cursor3D that is not a geometry node is left untouched.
                if (geometry == null)
                {
                    return;
                }

                geometry.ClearGeometry();
            }

            // Coinciding ends drop the 3D cursor after the node has already been cleared.
            if (actPoint.NearEqual(actPoint3))
            {
                Cursor3D = null;
                return;
            }

            // Both faces cover the same quad with reversed vertex order, one for each side of the
            // wall. The texture coordinates are all zero.
            Vector2 texCoord = new Vector2();
            // Seitenwand 1
            geometry.AddVertex(actPoint.x, actPoint.y, height, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint3.x, actPoint3.y, height, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint3.x, actPoint3.y, height + maxHeight, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint.x, actPoint.y, height + maxHeight, texCoord.x, texCoord.y);
            geometry.AddFace();
            // Seitenwand 2
            geometry.AddVertex(actPoint3.x, actPoint3.y, height, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint.x, actPoint.y, height, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint.x, actPoint.y, height + maxHeight, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint3.x, actPoint3.y, height + maxHeight, texCoord.x, texCoord.y);
            geometry.AddFace();

            Cursor3D = geometry;
        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            if (Tool is DivideRoomWallTool wallTool)
            {
                if (wallTool.Count <= 0)
                {
                    return;
                }

                // The wireframe rises StoryHeight from the point's z, unlike the 3D faces, which
                // stop at the story top.
                double dz = point.z;
                double hHeight = wallTool.StoryHeight;

                firstPoint = new Vector3(wallTool.StartPoint);
                secondPoint = new Vector3(point);

                // This returns before Lines3D is cleared, so the previous wireframe stays as it
                // was.
                if (firstPoint.NearEqual(secondPoint))
                {
                    return;
                }

                Lines3D.Clear();
                Poly3 poly = new Poly3();
                poly.Points.Add(new Vector3(firstPoint.x, firstPoint.y, dz));
                poly.Points.Add(new Vector3(secondPoint.x, secondPoint.y, dz));
                poly.Points.Add(new Vector3(secondPoint.x, secondPoint.y, dz + hHeight));
                poly.Points.Add(new Vector3(firstPoint.x, firstPoint.y, dz + hHeight));
                Lines3DAddPoly(poly);

                poly = new Poly3();
                poly.Points.Add(new Vector3(secondPoint.x, secondPoint.y, dz));
                poly.Points.Add(new Vector3(firstPoint.x, firstPoint.y, dz));
                poly.Points.Add(new Vector3(firstPoint.x, firstPoint.y, dz + hHeight));
                poly.Points.Add(new Vector3(secondPoint.x, secondPoint.y, dz + hHeight));
                Lines3DAddPoly(poly);

                // The lines carry the real coordinates, and base.Draw is handed a zero vector
                // instead of the mouse point.
                base.Draw(graphics, viewMap, new Vector3());
            }
        }

        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            if (Tool is DivideRoomWallTool wallTool && wallTool.Count > 0)
            {
                _ = wallTool.StartPoint;

                // These fallbacks cover a Draw3D call that comes before any Draw.
                if (firstPoint == null)
                {
                    firstPoint = new Vector3(wallTool.StartPoint);
                }

                if (secondPoint == null)
                {
                    secondPoint = new Vector3(point);
                }

                Vector2 spStart = new Vector2(firstPoint);
                Vector2 spEnd = new Vector2(secondPoint);
                CreateWall3D(wallTool, new Vector3(spStart.x, spStart.y, point.z), new Vector3(spEnd.x, spEnd.y, point.z));
                if (Cursor3D != null)
                {
                    // The base cursor is drawn at the node's world position, moved to the mouse
                    // point's height.
                    Vector3 newpnt = Cursor3D.GetWorldPosition();
                    newpnt.z = point.z;
                    base.Draw3D(viewMap, newpnt);
                }
            }
        }
    }
}
