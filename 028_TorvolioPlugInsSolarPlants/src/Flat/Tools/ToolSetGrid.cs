/*
 * Places a module placement grid on a solar area in two steps. First the area is picked:
 * OnDataReceived takes the plane of its outer contour, limits further input to that plane and
 * switches to a grid cursor. Then, as the cursor moves in the first update view, the grid origin
 * and its two directions are computed. They are either snapped to the nearest contour corner or
 * built from the cursor position and a set angle. A click writes them into the area's grid,
 * optionally after clearing existing systems, and updates the solar widget.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Flat.Cursors;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    public class ToolSetGrid : ToolOnePoint
    {
        protected Plane referencePlane;
        protected BaseSolarArea referenceArea;
        /// <summary>
        /// This field is readonly and changed in place, so the object returned by Pos follows the
        /// cursor. dirX and dirY are replaced by new vectors, so a DirX or DirY value read earlier
        /// keeps its old direction.
        /// </summary>
        private readonly Vector3 pos = new Vector3();
        private Vector3 dirX = new Vector3(Vector3.unitX);
        private Vector3 dirY = new Vector3(Vector3.unitY);
        private bool autoDetect = true;
        private double angle;
        private bool defaultDirY;
        private bool removeExistingSystems = true;

        /// <summary>
        /// Placement grids for solar modules
        /// </summary>
        /// <param name="doc">Doc</param>
        /// <param name="foil">Foil to add grid to</param>
        public ToolSetGrid(Document doc, BFoil foil) : base(doc, foil, Strings.strToolSetGrid, null, ExclusiveMode.DoNotKillFormerTool)
        {
            restrictToWorkingPlane = false;
        }

        public ToolSetGrid(Document doc, BFoil foil, string undoText) 
            : base(doc, foil, undoText, null, ExclusiveMode.DoNotKillFormerTool)
        {
            restrictToWorkingPlane = false;
        }

        public Plane ReferencePlane => referencePlane;

        public bool AutoDetect
        {
            get => autoDetect;
            set => autoDetect = value;
        }

        public double Angle
        {
            get => angle;
            set => angle = value;
        }

        public bool DefaultDirY
        {
            get => defaultDirY;
            set => defaultDirY = value;
        }

        public bool RemoveExistingSystems
        {
            get => removeExistingSystems;
            set => removeExistingSystems = value;
        }

        public Vector3 Pos => pos;

        public Vector3 DirX => dirX;

        public Vector3 DirY => dirY;

        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);

            if (viewMap != document.FirstUpdatViewMap) 
                return;

            _cursorModifyObject();
        }

        protected override Result TransferPoint(Vector3 point)
        {
            base.TransferPoint(point);

            // Returns NoData until an area has been picked.
            if (referencePlane == null || referenceArea == null)
                return Result.NoData;

            var wasInitialized = referenceArea.InitializeUpdate();
            try
            {
                referenceArea.Props.DefaultDirY = defaultDirY;

                // With removeExistingSystems false, the existing systems are kept alongside the
                // new grid.
                if (removeExistingSystems) 
                    referenceArea.Props.Grid.Systems.Clear();

                referenceArea.Props.Grid.Initialize(referencePlane, pos, dirX, dirY);
                // The new grid is applied from code, so FinalizeUpdate computes the area's modules.
                referenceArea.ApplyDataToObject((System.Collections.IList)null, null);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                referenceArea.FinalizeUpdate(wasInitialized);
                SolarPlants.UpdateSolarWidget(Application.ActiveDocument);
            }

            // Reported even when the grid update threw and was only logged.
            return Result.DataReceived;
        }

        public override void OnDataReceived(Result result)
        {
            if (resultingObject is BaseSolarArea)
            {
                referenceArea = resultingObject as BaseSolarArea;
                referencePlane = referenceArea.Props.Contour.GetPolygonPlane();
                // A clockwise outer contour is reversed in the area's own data and the plane is
                // taken again. The plane therefore always comes from a contour that does not wind
                // clockwise.
                if (referenceArea.Props.Contour[0].Winding == Util.WindingRule.Clockwise )
                {
                    referenceArea.Props.Contour[0].Revert();
                    referencePlane = referenceArea.Props.Contour.GetPolygonPlane();
                }
                // Earlier constraints are dropped, so later input is bound only by the area's
                // plane constraint.
                ToolConstraintStack.Clear();
                ToolConstraintStack.Push(new ToolConstraintPlane(referencePlane));
                cursor = new CursorGrid(this, true);
            }

            base.OnDataReceived(result);
        }

        private void _cursorModifyObject()
        {
            if (referenceArea == null || referencePlane == null)
                return; // Do nothing if too early

            try
            {
                if (autoDetect)
                {
                    // A cursor outside the outer contour leaves the origin and directions as they
                    // were last set.
                    if (referenceArea.Props.Contour[0].IsPointInside(currentPoint))
                    {
                        var points = referenceArea.Props.Contour[0].Points;
                        var grid = points.GetNearestPoint(currentPoint);
                        pos.CopyValuesFrom(grid);

                        // Neighbors wrap around the ring: with four points, corner 0 gives next 1
                        // and previous 3, and corner 3 gives next 0 and previous 2. dirX points to
                        // the next corner and dirY to the previous one, so both follow contour
                        // edges and need not be at right angles.
                        var index = points.IndexOf(grid);
                        var i1 = (index + 1) % points.Count;
                        var i2 = index <= 0 ? points.Count - 1 : index - 1;
                        dirX = points[i1] - points[index];
                        dirY = points[i2] - points[index];
                        dirX.Normalize();
                        dirY.Normalize();
                    }
                }
                else
                {
                    pos.CopyValuesFrom(currentPoint);
                    // Inverting the inverse matrix gives the transform from plane coordinates to
                    // world coordinates. The unit X axis, rotated by the angle about Z, therefore
                    // lands in the area's plane.
                    var planeMatrix = referencePlane.CreateInverseMatrix().Inverse();

                    dirX = new Vector3(Vector3.unitX);
                    dirX.Rotate(Vector3.zeroVector, Vector3.unitZ, angle);
                    dirX.Transform(planeMatrix);
                    dirX.Normalize();

                    // The inverted cross product equals the normal crossed with dirX, a direction
                    // in the plane at right angles to dirX.
                    dirY = dirX.CrossProduct(referencePlane.Normal);
                    dirY.Invert();
                    dirY.Normalize();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }
    }
}
