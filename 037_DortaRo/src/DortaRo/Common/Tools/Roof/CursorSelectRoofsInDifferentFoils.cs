/*
 * Highlights roofs for the ToolSelectRoofsInDifferentFoils tool while a roof surface is under the
 * cursor. GetRoofShapes combines the tool's roofList with the shape that owns the hovered surface.
 * In 2D, the outlines and hatch lines of the shared surface representations belonging to those
 * shapes are drawn. In 3D, every surface of those shapes is filled as a slab at the shape's level
 * height. Nothing is drawn when CurrRoofSurface is null, and exceptions are logged rather than
 * thrown.
 */
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.GeoTools;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using System;
using System.Collections.Generic;

namespace DortaRo.Common.Tools.Roof
{
    public class CursorSelectRoofsInDifferentFoils : Cursor3dUniversal
    {
        public CursorSelectRoofsInDifferentFoils(ToolSelectRoofsInDifferentFoils tool) : base(tool)
        {
            // The constructor puts the cursor in roof-under-cursor mode from the start.
            this.CursorFlags = Cursor3dUniversalFlags.roofUnderCursor;
        }

        protected override void DrawRoofUnderCursor2D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            try
            {
                if (theTool.CurrRoofSurface != null)
                {
                    lineColor = theTool.CursorLineColor;
                    lineWidth = theTool.CursorLineWidth;

                    List<BaseRoofShape> roofShapes = GetRoofShapes(theTool);

                    // A representation is drawn only when the BaseRoofSurface in its Tag has a
                    // parent shape in the list, so every face of each listed roof is outlined.
                    foreach (RepRoofSurface roofRep in theTool.GlobalRoofSurfacesRep)
                    {
                        BaseRoofShape parentShape = ((roofRep.roofSurface as Poly3W).Tag as BaseRoofSurface).FindParent(typeof(BaseRoofShape)) as BaseRoofShape;

                        foreach (BaseRoofShape tempRoofShape in roofShapes)
                        {
                            if (tempRoofShape == parentShape)
                            {
                                for (int i = 0; i < roofRep.roofSurface.PointCount; i++)
                                {
                                    // The next index falls back to 0 after the last point, closing
                                    // the loop. With 4 points, for example, the edges are 0-1,
                                    // 1-2, 2-3 and 3-0.
                                    int index = 0;
                                    if (i + 1 < roofRep.roofSurface.PointCount) index = i + 1;
                                    Line3 line = new Line3();
                                    line.p1.CopyValuesFrom(roofRep.roofSurface.Points[i]);
                                    line.p2.CopyValuesFrom(roofRep.roofSurface.Points[index]);
                                    Lines3DAddLine(line);
                                }
                                // The hatch segments built by RepRoofSurface are added on top of
                                // the outline.
                                for (int i = 0; i < roofRep.hatchLines.Count; i++) Lines3DAddLine(roofRep.hatchLines[i]);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log((object)this, "DrawRoofUnderCursor3D", ex);
            }
        }

        /// <summary>
        /// Starts from the tool's roofList and appends the shape that owns the surface under the
        /// cursor, unless that shape is already listed. This way the hovered roof is shown
        /// alongside the listed roofs without appearing twice.
        /// </summary>
        private static List<BaseRoofShape> GetRoofShapes(TorvolioTool3dUniversal currentTool)
        {
            List<BaseRoofShape> roofShapes = new List<BaseRoofShape>();
            ToolSelectRoofsInDifferentFoils theTool = currentTool as ToolSelectRoofsInDifferentFoils;
            if (currentTool != null)
            {
                roofShapes.AddRange(theTool.roofList);
            }
            
            // CurrRoofSurface has already been checked by the callers. When its Tag is not a
            // BaseRoofSurface, only the tool's list is returned.
            BaseRoofSurface surface = (currentTool.CurrRoofSurface as Poly3W).Tag as BaseRoofSurface;
            if (surface != null)
            {
                BaseRoofShape currentRoofShape = surface.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                if (currentRoofShape != null && !roofShapes.Contains(currentRoofShape)) roofShapes.Add(currentRoofShape);
            }
            return roofShapes;
        }

        protected override void DrawRoofUnderCursor3D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            try
            {
                if (theTool.CurrRoofSurface != null)
                {
                    List<BaseRoofShape> roofShapes = GetRoofShapes(theTool);

                    Vector3 fillLightDirection = new Vector3(0.0, 0.0, 1.0);

                    foreach (BaseRoofShape tempRoofShape in roofShapes)
                    {
                        // The translation lifts each surface clone by its shape's level Z, so the
                        // slab is drawn at that shape's height.
                        var matrix = Matrix34.Translation(0.0, 0.0, tempRoofShape.GetLevelZ());
                        foreach (IBaseObject child in tempRoofShape.FindChildren(typeof(BaseRoofSurface), searchUnderChildrens: true))
                        {
                            BaseRoofSurface surface = (BaseRoofSurface)child;

                            // Surfaces with no polygon, or with fewer than three points, are
                            // skipped because they cannot form a filled area.
                            if (surface.RoofSurface != null && surface.RoofSurface.PointCount > 2)
                            {
                                Poly3 poly = AECRoofSurface.SurfacePolyCloneFrom(surface.RoofSurface, matrix);
                                // The plane of the translated clone is computed before the slab is
                                // drawn from it.
                                poly.GetPolygonPlane();
                                LocalDrawSlab3D(poly, fillLightDirection, null);
                            }
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                Logging.Log((object)this, "DrawRoofUnderCursor3D", ex);
            }
        }
    }
}
