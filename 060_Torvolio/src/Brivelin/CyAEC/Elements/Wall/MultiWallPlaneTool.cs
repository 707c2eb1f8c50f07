/*
 * One-point tool that gathers all walls lying in one plane with the wall under the cursor. On
 * mouse move it scans the snaps, and the first one with a plane that resolves to a BaseWall,
 * directly or through up to two parent nodes, fills selectedWalls via
 * FacadeManager.GetWallsInPlane; if no snap resolves to a wall, the collected walls are reset. A
 * transferred point, the Done menu, or a key handled with SuccessContinueUser each call
 * CreateMultiWallPlane, which turns the collected walls into outline polygons and a
 * ResultingWallData and then empties the list. The tool finishes only when that result exists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Brivelin.CyAEC.Elements;
using Brivelin.CyAEC.Elements.Wall.FacadeGrid;
using Brivelin.CyCore;
using Brivelin.CyCore.Tools;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Geometry;
using Brivelin.CyVisu.Public;

namespace Brivelin.CyAEC.Elements.Wall
{
    /// <summary>
    /// Tool to pick all walls lying in one plane.
    /// </summary>
    public class MultiWallPlaneTool : ToolOnePoint
    {
        /// <summary>
        /// Walls found on the latest mouse move; GetWallsInPlane fills it and ClearHighlights
        /// resets and empties it.
        /// </summary>
        readonly List<WallSideData> selectedWalls;
        /// <summary>
        /// Outline polygons built from selectedWalls by the most recent CreateMultiWallPlane.
        /// </summary>
        protected Poly3ExList polyList;
        private double minLevel;
        /// <summary>
        /// Plane of the most recently checked snap that has one; read through NewPlane.
        /// </summary>
        private Plane plane;

        public MultiWallPlaneTool(CyCore.Document doc, BFoil foil, string undoText) :
            base(doc, foil, undoText, null, CyCore.Tools.Tool.ExclusiveMode.Restricted)
        {
            selectedWalls = new List<WallSideData>();
            cursor = new WallPlaneToolCursor(this);
        }

        /// <summary>
        /// Sets the point.
        /// </summary>
        /// <param name="point">The point.</param>
        protected override Result TransferPoint(Vector3 point)
        {
            base.TransferPoint(point);
            CreateMultiWallPlane();
            if (this.ResultingObject == null)
                return Result.ContinueUser;
            return Result.Done;
        }

        /// <summary>
        /// Handles the MouseMove event..
        /// </summary>
        public override Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
        {
            bool restore = false;

            SnapInfo snap = SnapInfo;
            if (snap != null)
            {
                for (int i = 0; i < snap.Count; i++)
                {
                    if (snap[i].SnapPlane != null)
                    {
                        // Set before the wall check, so a snap plane that belongs to no wall still
                        // replaces the stored plane.
                        plane = snap[i].SnapPlane;
                        // The GUID lookup climbs at most two parent levels from the snapped node.
                        IBaseObject baseobj = Document.FindBaseObjectByGuid(snap[i].SnapObject3D.GUID);
                        if ((null == baseobj) && (snap[i].SnapObject3D.Parent != null))
                        {
                            // try the parent node of the snapobject (e.g. LightingNode in LightShape.Solid)
                            baseobj = Document.FindBaseObjectByGuid(snap[i].SnapObject3D.Parent.GUID);

                            if ((null == baseobj) && (snap[i].SnapObject3D.Parent.Parent != null))
                            {
                                // try the parent node of the snapobject (e.g. BaseObjectNode in LightShape)
                                baseobj = Document.FindBaseObjectByGuid(snap[i].SnapObject3D.Parent.Parent.GUID);
                            }
                        }

                        // A non-wall snap sets restore; a later wall snap resets it and ends the
                        // loop.
                        if (!(baseobj is BaseWall))
                        {
                            restore = true;
                        }
                        else
                        {
                            BaseWall sideWall = baseobj as BaseWall;
                            FacadeManager.GetWallsInPlane(selectedWalls, document, plane, typeof(BaseWall), false, sideWall);
                            restore = false;
                            break;
                        }
                    }
                }
            }

            // Highlights are cleared when no snap resolved to a wall or nothing was snapped at
            // all.
            if ((restore) || (snap == null) || (snap.Count == 0))
                ClearHighlights();

            return base.OnMouseMove(sender, e, viewMap);
        }

        public override void Menu_DoneClick(object sender, EventArgs e)
        {
            // Uses the current point, so Done acts like a click at the cursor.
            TransferPoint(currentPoint);
            base.Menu_DoneClick(sender, e);
        }


        /// <summary>
        /// Turns off transparent visualization on every collected wall and empties the list.
        /// </summary>
        void ClearHighlights()
        {
            foreach (WallSideData wallSideData in selectedWalls)
            {
                wallSideData.Wall.TransparentVisualization = false;
            }
            selectedWalls.Clear();
        }

        void CreateMultiWallPlane()
        {
            polyList = FacadeManager.CreateWallsInPlanePolys(selectedWalls, 0);
            List<Guid> relevantWallsGuids = new List<Guid>();

            // Wall GUIDs are only kept when the combined outline has area; otherwise no result
            // is made.
            if (polyList.Area > 0)
            {
                // GUIDs are taken only when the outline has area; otherwise none are collected.
                relevantWallsGuids.AddRange(selectedWalls.Select(b => b.Wall.ObjectGuid));
            }
            // A result object is only made when walls were found, so callers keep waiting otherwise.
            ResultingObject = polyList.Area > 0 ? new ResultingWallData(polyList, relevantWallsGuids) : null;
            // The list is emptied after each attempt, so the next result needs fresh mouse moves
            // to collect walls.
            ClearHighlights();
        }

        /// <summary>
        /// Handles the KeyDown event..
        /// </summary>
        public override Tool.Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            // Only SuccessContinueUser from the base handler triggers building the result; every
            // other result is returned unchanged.
            Tool.Result retResult = base.OnKeyDown(sender, e, viewMap);
            if (retResult == Tool.Result.SuccessContinueUser)
            {
                CreateMultiWallPlane();

                if (this.ResultingObject == null)
                    return Result.ContinueUser;
                return Result.Done;
            }
            return retResult;
        }

        internal Plane NewPlane
        {
            get { return plane; }
        }

        #region Public Properties

        /// <summary>
        /// Only stored and returned here.
        /// </summary>
        public double MinLevel
        {
            get
            {
                return minLevel;
            }
            set
            {
                minLevel = value;
            }
        }

        #endregion

        /// <summary>
        /// Sets the status bar text
        /// </summary>
        public override void SetStatusbarText()
        {
            CyCore.Application.StatusbarText = CyCore.ResourceHelper.GetString("strStatusToolChoosePlane") + " " +
                CyCore.ResourceHelper.GetString("strStatusToolChooseMultiPlane");
        }

        /// <summary>
        /// Result handed out as ResultingObject: outline polygons, the GUIDs of the walls used, and
        /// a flag that defaults to true; each is set only in the constructor.
        /// </summary>
        public class ResultingWallData
        {
            public ResultingWallData(Poly3ExList polys, List<Guid> wallGuids, bool withOpenings = true)
            {
                this.Polys = polys;
                this.WallGuids = wallGuids;
                this.WithOpenings = withOpenings;
            }

            public Poly3ExList Polys { get; private set; }
            public List<Guid> WallGuids { get; private set; }
            public bool WithOpenings { get; private set; }
        }
    }



}
