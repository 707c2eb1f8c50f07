/*
 * Shows a live preview of a building-stretch operation for ExtendBuildingTool, in both 2D and 3D
 * views. Both paths read the tool's hit objects, selection rectangle and translation, and move
 * only the wall endpoints, roof reference-edge endpoints or whole supports and chimneys that the
 * code picks, without changing the model. The 2D Draw calls the tool's UpdateTranslation and
 * collects outline lines; Draw3D rebuilds a single geometry node through UpdateCursor3D and places
 * it at the base level. Roof edges in 3D are drawn as thin boxes built by AddRoofLineCursor.
 */
using System;
using System.Drawing;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using FenviVan.MelvaTix.Elements.Roof;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
    public class ExtendBuildingCursor : CyCore.Cursors.Cursor
    {
        /// <summary>
        /// The tool passes its fourth picked point and the lowest story or foil level it found.
        /// Creating the GUID once means every rebuilt 3D node keeps the same identity for as long
        /// as this cursor lives.
        /// </summary>
        public ExtendBuildingCursor(Tool Tool, Vector3 startPoint, double z) : base(Tool)
        {
            referencePoint = startPoint;
            baseLevel = z;
            nodeGuid = Guid.NewGuid();
        }

        /// <summary>
        /// Adds a thin rectangular box along the edge to the node: six quads, four sides plus
        /// bottom and top, each closed with AddFace. For a line from (0,0) to (1,0), the footprint
        /// is offset 0.02 to each side of the edge, giving 1 by 0.04, and the box is 0.04 tall. A
        /// null line adds nothing.
        /// </summary>
        private void AddRoofLineCursor(Line3 roofLine, IGeometryNode node)
        {
            if (roofLine != null)
            {
                const double halfWidth = 0.02;
                const double boxHeight = 0.04;
                // Both the bottom and the top use only p1's height, so an edge that slopes between
                // p1 and p2 is drawn as a level box at the start height.
                double z = roofLine.p1.z;
                var vector = roofLine.p1;
                var vector2 = roofLine.p2;
                // The direction is taken in XY only, so the side offsets below are horizontal.
                var vector3 = new Vector2(vector2 - vector).Normalized();
                var vector4 = new Vector2();
                var vector5 = new Vector2(vector);
                var vector6 = new Vector2(vector2);
                var vector7 = vector3.Perpendiculared();
                var vector8 = vector3.PerpendicularedRight();
                // The corners run start-right, end-right, end-left, start-left, so consecutive
                // pairs trace the outline and each side quad joins two neighbouring corners.
                var vector9 = vector5.AddedToPoint(halfWidth, vector8);
                var vector10 = vector6.AddedToPoint(halfWidth, vector8);
                var vector11 = vector6.AddedToPoint(halfWidth, vector7);
                var vector12 = vector5.AddedToPoint(halfWidth, vector7);
                // Every vertex gets the same texture coordinate from one default Vector2, so the
                // box carries no texture mapping.
                node.AddVertex(vector9.x, vector9.y, z, vector4.x, vector4.y);
                node.AddVertex(vector10.x, vector10.y, z, vector4.x, vector4.y);
                node.AddVertex(vector10.x, vector10.y, z + boxHeight, vector4.x, vector4.y);
                node.AddVertex(vector9.x, vector9.y, z + boxHeight, vector4.x, vector4.y);
                node.AddFace();
                node.AddVertex(vector10.x, vector10.y, z, vector4.x, vector4.y);
                node.AddVertex(vector11.x, vector11.y, z, vector4.x, vector4.y);
                node.AddVertex(vector11.x, vector11.y, z + boxHeight, vector4.x, vector4.y);
                node.AddVertex(vector10.x, vector10.y, z + boxHeight, vector4.x, vector4.y);
                node.AddFace();
                node.AddVertex(vector11.x, vector11.y, z, vector4.x, vector4.y);
                node.AddVertex(vector12.x, vector12.y, z, vector4.x, vector4.y);
                node.AddVertex(vector12.x, vector12.y, z + boxHeight, vector4.x, vector4.y);
                node.AddVertex(vector11.x, vector11.y, z + boxHeight, vector4.x, vector4.y);
                node.AddFace();
                node.AddVertex(vector12.x, vector12.y, z, vector4.x, vector4.y);
                node.AddVertex(vector9.x, vector9.y, z, vector4.x, vector4.y);
                node.AddVertex(vector9.x, vector9.y, z + boxHeight, vector4.x, vector4.y);
                node.AddVertex(vector12.x, vector12.y, z + boxHeight, vector4.x, vector4.y);
                node.AddFace();
                // The last two faces reuse the four corners at the base height and then at the top
                // height, which caps the box.
                node.AddVertex(vector9.x, vector9.y, z, vector4.x, vector4.y);
                node.AddVertex(vector10.x, vector10.y, z, vector4.x, vector4.y);
                node.AddVertex(vector11.x, vector11.y, z, vector4.x, vector4.y);
                node.AddVertex(vector12.x, vector12.y, z, vector4.x, vector4.y);
                node.AddFace();
                node.AddVertex(vector9.x, vector9.y, z + boxHeight, vector4.x, vector4.y);
                node.AddVertex(vector10.x, vector10.y, z + boxHeight, vector4.x, vector4.y);
                node.AddVertex(vector11.x, vector11.y, z + boxHeight, vector4.x, vector4.y);
                node.AddVertex(vector12.x, vector12.y, z + boxHeight, vector4.x, vector4.y);
                node.AddFace();
            }
        }

        /// <summary>
        /// Builds the 3D preview only when the tool has hit objects and a selection rectangle. If
        /// Cursor3D exists but is not a geometry node, the method returns and leaves it unchanged.
        /// </summary>
        private void UpdateCursor3D(Vector3 point, IViewMapGeo viewMap, ExtendBuildingTool tool)
        {
            var viewMan = viewMap.ViewMan as ViewMan3D;
            if (tool != null && tool.HittedObjects != null && tool.ChooseRect != null)
            {
                IGeometryNode geometryNode;
                // The first call creates the node with the cursor's fixed GUID. Later calls empty
                // the existing node and refill it, so the preview keeps one scene node.
                if (Cursor3D == null)
                {
                    geometryNode = SceneManager.CreateGeometryNode();
                    geometryNode.GUID = nodeGuid;
                }
                else
                {
                    geometryNode = Cursor3D as IGeometryNode;
                    if (geometryNode == null)
                    {
                        return;
                    }

                    geometryNode.RemoveChildren();
                    geometryNode.ClearGeometry();
                }

                foreach (IBaseObject baseObject in tool.HittedObjects)
                {
                    var baseObject2 = (BaseObject) baseObject;
                    // A wall is previewed from a copy of its centre line. Only the endpoints
                    // inside the rectangle are shifted, which stretches the wall rather than
                    // moving it.
                    if (baseObject2 is BaseWall baseWall)
                    {
                        var line = new Line3(baseWall.CenterLine);
                        if (tool.ChooseRect.IsPointInside(line.p1, true, true))
                        {
                            line.p1.Translate(tool.Translation);
                        }

                        if (tool.ChooseRect.IsPointInside(line.p2, true, true))
                        {
                            line.p2.Translate(tool.Translation);
                        }

                        // If the wall cannot add its own 3D cursor, the loop does not skip it and
                        // falls through to the type checks below.
                        if (baseWall.AddCursor3D(line, geometryNode))
                        {
                            continue;
                        }
                    }

                    // Supports and chimneys reuse the view manager's cursoring object when it has
                    // one. Otherwise they use a clone of their visualization, so the model's own
                    // scene node is not added to the cursor.
                    if (baseObject2 is BaseSupport baseSupport)
                    {
                        var sceneNode = viewMan.GetCursoringObject(baseSupport);
                        if (sceneNode == null)
                        {
                            var sceneNode2 = baseSupport.GetVisualizationObject();
                            if (sceneNode2 != null)
                            {
                                sceneNode = (ISceneNode) ((ICloneable) sceneNode2).Clone();
                            }
                        }

                        if (sceneNode != null)
                        {
                            geometryNode.AddChild(sceneNode);
                        }
                    }
                    else if (baseObject2 is BaseChimney baseChimney)
                    {
                        var sceneNode3 = viewMan.GetCursoringObject(baseChimney);
                        if (sceneNode3 == null)
                        {
                            var sceneNode4 = baseChimney.GetVisualizationObject();
                            if (sceneNode4 != null)
                            {
                                sceneNode3 = (ISceneNode) ((ICloneable) sceneNode4).Clone();
                            }
                        }

                        if (sceneNode3 != null)
                        {
                            geometryNode.AddChild(sceneNode3);
                        }
                    }
                    else if (baseObject2 is BaseRoof roof)
                    {
                        // Roofs are previewed only through the reference edges of their direct
                        // BaseRoofSection children.
                        var list = roof.FindChildren(typeof(BaseRoofSection), false);
                        var enumerator2 = list.GetEnumerator();
                        {
                            while (enumerator2.MoveNext())
                            {
                                var baseObject3 = enumerator2.Current;
                                var baseObject4 = (BaseObject) baseObject3;
                                if (baseObject4 is BaseRoofSection baseRoofSection)
                                {
                                    var edgeMoved = false;
                                    var referenceEdge = ((CaltaRa.Elements.Roof.RoofSection) baseRoofSection.SectionProperties.Data).ReferenceEdge;
                                    var line2 = new Line3(referenceEdge);
                                    if (tool.ChooseRect.IsPointInside(referenceEdge.p1, true, true))
                                    {
                                        edgeMoved = true;
                                        line2.p1.Translate(tool.Translation);
                                    }

                                    if (tool.ChooseRect.IsPointInside(referenceEdge.p2, true, true))
                                    {
                                        edgeMoved = true;
                                        line2.p2.Translate(tool.Translation);
                                    }

                                    // An edge with neither endpoint inside the rectangle is
                                    // skipped, so only edges that move get a box.
                                    if (edgeMoved)
                                    {
                                        AddRoofLineCursor(line2, geometryNode);
                                    }
                                }
                            }

                            continue;
                        }
                    }
                }

                // This is reached even when nothing was added, so an empty node replaces any
                // earlier preview.
                Cursor3D = geometryNode;
            }
        }

        /// <summary>
        /// Draws the 2D preview as lines only when the view is a ViewMap2D with a ViewMan2D and the
        /// tool state is complete. In any other case Lines3D is left empty and nothing is drawn.
        /// </summary>
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            // Clearing first stops lines from the previous frame surviving a draw that returns
            // early.
            Lines3D.Clear();
            if (viewMap is ViewMap2D)
            {
                var viewMap2D = (ViewMap2D) viewMap;
                if ((ViewMan2D) viewMap2D.ViewMan != null)
                {
                    var tool = Tool as ExtendBuildingTool;
                    if (tool != null && tool.HittedObjects != null && tool.ChooseRect != null)
                    {
                        // Refreshing the translation from the drawn point keeps the outlines in
                        // step with the mouse before they are built.
                        tool.UpdateTranslation(point);
                        foreach (IBaseObject baseObject in tool.HittedObjects)
                        {
                            var baseObject2 = (BaseObject) baseObject;
                            if (baseObject2 is BaseWall baseWall)
                            {
                                var line = new Line3(baseWall.CenterLine);
                                if (tool.ChooseRect.IsPointInside(line.p1, true, true))
                                {
                                    line.p1.Translate(tool.Translation);
                                }

                                if (tool.ChooseRect.IsPointInside(line.p2, true, true))
                                {
                                    line.p2.Translate(tool.Translation);
                                }

                                // If the wall returns no polygons, it falls through to the checks
                                // below instead of being skipped.
                                var poly3List = baseWall.CursorPolys(line, viewMap);
                                if (poly3List != null)
                                {
                                    Lines3DAddPolys(poly3List);
                                    continue;
                                }
                            }

                            // Supports and chimneys move as a whole. Their face polygons are
                            // copied first, so translating the copies leaves the element's stored
                            // geometry untouched.
                            if (baseObject2 is BaseSupport baseSupport)
                            {
                                if (baseSupport.FacesPolys.Count != 0)
                                {
                                    var poly3List2 = new Poly3ExList();
                                    foreach (Poly3Ex poly3Ex in baseSupport.FacesPolys)
                                    {
                                        poly3List2.Add(new Poly3Ex(poly3Ex));
                                    }

                                    poly3List2.Translate(tool.Translation);
                                    Lines3DAddPolys(poly3List2);
                                    continue;
                                }
                            }
                            else if (baseObject2 is BaseChimney baseChimney)
                            {
                                if (baseChimney.FacesPolys.Count != 0)
                                {
                                    var poly3List3 = new Poly3ExList();
                                    foreach (Poly3Ex poly3Ex2 in baseChimney.FacesPolys)
                                    {
                                        poly3List3.Add(new Poly3Ex(poly3Ex2));
                                    }

                                    poly3List3.Translate(tool.Translation);
                                    Lines3DAddPolys(poly3List3);
                                    continue;
                                }
                            }
                            else if (baseObject2 is BaseRoof roof)
                            {
                                // Same rule as in 3D: only reference edges with at least one
                                // endpoint inside the rectangle are drawn, here as plain lines.
                                var list = roof.FindChildren(typeof(BaseRoofSection), false);
                                var enumerator3 = list.GetEnumerator();
                                {
                                    while (enumerator3.MoveNext())
                                    {
                                        var baseObject3 = enumerator3.Current;
                                        var baseObject4 = (BaseObject) baseObject3;
                                        if (baseObject4 is BaseRoofSection baseRoofSection)
                                        {
                                            var edgeMoved = false;
                                            var referenceEdge = ((CaltaRa.Elements.Roof.RoofSection) baseRoofSection.SectionProperties.Data).ReferenceEdge;
                                            var line2 = new Line3(referenceEdge);
                                            if (tool.ChooseRect.IsPointInside(referenceEdge.p1, true, true))
                                            {
                                                edgeMoved = true;
                                                line2.p1.Translate(tool.Translation);
                                            }

                                            if (tool.ChooseRect.IsPointInside(referenceEdge.p2, true, true))
                                            {
                                                edgeMoved = true;
                                                line2.p2.Translate(tool.Translation);
                                            }

                                            if (edgeMoved)
                                            {
                                                Lines3DAddLine(line2);
                                            }
                                        }
                                    }

                                    continue;
                                }
                            }
                        }

                        // The translation is already applied to the collected lines, so the base
                        // draw gets a new Vector3 rather than the mouse point.
                        base.Draw(graphics, viewMap, new Vector3());
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds the node on every 3D draw, then draws it at its world position with the height
        /// replaced by the base level. Nothing is drawn when the tool is not an ExtendBuildingTool.
        /// </summary>
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            var tool = Tool as ExtendBuildingTool;
            if (tool != null)
            {
                UpdateCursor3D(point, viewMap, tool);
                if (Cursor3D != null)
                {
                    var worldPosition = Cursor3D.GetWorldPosition();
                    worldPosition.z = baseLevel;
                    base.Draw3D(viewMap, worldPosition);
                }
            }
        }

        /// <summary>
        /// Returns the reference point passed in at construction, which is the tool's fourth picked
        /// point.
        /// </summary>
        public Vector3 StartPoint
        {
            get
            {
                return referencePoint;
            }
        }

        private Vector3 referencePoint;

        /// <summary>
        /// The lowest level found by the tool when it collected the hit objects; Draw3D uses it as
        /// the cursor height.
        /// </summary>
        private double baseLevel;

        /// <summary>
        /// Assigned to the 3D node when it is first created.
        /// </summary>
        private Guid nodeGuid;
    }
}
