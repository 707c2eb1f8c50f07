/*
 * Draws the cursor for the trim-wall tool. In 2D views it copies the per-view lines that a
 * choose-object tool has stored. In 3D it keeps one geometry node, rebuilt each frame from the
 * tool's wall start and end points, and draws at the node's position using the start point's
 * height.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Wall {
    using Torvolio.CyCore;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyVisu.Public;
    using System;
    using System.Drawing;

    public class TrimWallCursor : Cursor {
        /// <summary>
        /// One GUID per cursor instance, given to the geometry node only when a new node is
        /// created.
        /// </summary>
        readonly Guid cursorNodeGuid;

        public TrimWallCursor(Tool Tool) : base(Tool) {
            lineWidth = 2;
            lineColor = Color.Green;
            cursorNodeGuid = Guid.NewGuid();
        }

        /// <summary>
        /// Reuses the existing 3D node after clearing its geometry. If Cursor3D is set but is not a
        /// geometry node, the method returns without changing it. Missing or nearly equal endpoints
        /// set Cursor3D to null. Cursor3D is reassigned only when AddCursor3D reports success.
        /// </summary>
        void UpdateCursor3D(TrimWallTool trimTool, Vector3 startPoint, Vector3 endPoint) {
            IGeometryNode geometryNode;
            if (Cursor3D == null) {
                geometryNode = SceneManager.CreateGeometryNode();
                geometryNode.GUID = cursorNodeGuid;
            } else {
                geometryNode = Cursor3D as IGeometryNode;
                if (geometryNode == null) {
                    return;
                }

                geometryNode.ClearGeometry();
            }

            if (startPoint == null || endPoint == null) {
                Cursor3D = null;
                return;
            }

            if (startPoint.NearEqual(endPoint)) {
                Cursor3D = null;
                return;
            }

            Line3 line = new Line3(startPoint, endPoint);
            if (trimTool.WallToTrim.AddCursor3D(line, geometryNode)) {
                Cursor3D = geometryNode;
            }
        }

        /// <summary>
        /// Rebuilds the line list on every draw, and passes the zero vector instead of the mouse
        /// point.
        /// </summary>
        public override void Draw(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Vector3 point) {
            Lines3DClear();
            ToolChooseObject chooseTool = tool as ToolChooseObject;
            if (chooseTool != null && chooseTool.ViewMapLines.ContainsKey(viewMap)) {
                Line3List lines = chooseTool.ViewMapLines[viewMap];
                lines3D.AddRange(lines);
            }

            base.Draw(graphics, viewMap, Vector3.zeroVector);
        }

        /// <summary>
        /// If the start point is null, UpdateCursor3D sets Cursor3D to null, so the base draw is
        /// skipped. The height is taken from the start point rather than from the node.
        /// </summary>
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point) {
            TrimWallTool trimTool = Tool as TrimWallTool;
            if (trimTool != null) {
                UpdateCursor3D(trimTool, trimTool.WallStartPoint, trimTool.WallEndPoint);
                if (Cursor3D != null) {
                    Vector3 position = Cursor3D.GetWorldPosition();
                    position.z = trimTool.WallStartPoint.z;
                    base.Draw3D(viewMap, position);
                }
            }
        }
    }
}
