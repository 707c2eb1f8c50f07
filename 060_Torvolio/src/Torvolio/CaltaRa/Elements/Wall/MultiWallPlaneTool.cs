/*
 * Lets the user point at a wall face and turns all walls lying in that face's plane into polygons.
 * Each mouse move looks through the snap results, resolves the snapped 3D object (or its parent or
 * grandparent) to a document object and, for a wall, has FacadeManager fill wallSideData. When no
 * wall is hit, the list is emptied and those walls lose TransparentVisualization. A point, the
 * Done menu or a key that finishes the tool turns the collected sides into polyList and
 * ResultingObject; with zero area there is no result and the tool keeps running.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Wall.FacadeGrid;

namespace Torvolio.CaltaRa.Elements.Wall
{
    #region MultiWallPlaneTool

    /// <summary>
    /// Represents the choose plane tool.
    /// </summary>
    /// <remarks>
    /// Choosing the plane can be done by:
    /// 
    /// - choose single object (Plane3 or BaseFloor or BaseObject or SolidObject3d) with
    ///   left click + ctrl for multiple choosing
    ///   
    /// </remarks>
    public class MultiWallPlaneTool : ToolOnePoint
    {
        #region constructor
        /// <summary>
        /// Konstruktion
        /// </summary>
        /// <param name="doc">Doc</param>
        /// <param name="foil">Foil</param>
        /// <param name="undoText">Undo text</param>
        public MultiWallPlaneTool(Document doc, BFoil foil,string undoText)
            : base(doc, foil, undoText,null, ExclusiveMode.Without)
        {
            // The list lives as long as the tool and is filled and cleared in place.
            wallSideData = new List<WallSideData>();
            this.cursor = new MultiWallPlaneCursor(this);
        }
        #endregion

        #region methods

        protected override Tool.Result TransferPoint(Torvolio.CyMath.Vector3 point)
        {
            base.TransferPoint(point);

            // finish
            this.CreatePolyList();
            // Without enclosed area the point is consumed and the tool stays active.
            if(this.ResultingObject == null)
            {
                return Result.Standard;
            }

            return Result.FinishedWithResult;
        }

        public override Tool.Result OnMouseMove(object sender, System.Windows.Forms.MouseEventArgs e, IViewMapGeo viewMap)
        {
            // snap test
            bool wallNotHit = false;
            SnapInfo sp = this.SnapInfo;
            if (sp != null)
            {
                // Only entries with a snap plane are examined, and the first one that resolves to
                // a wall ends the search.
                for (int i = 0; i < sp.Count; i++)
                {
                    if(sp[i].SnapPlane != null)
                    {
                        // The plane is remembered even when its object turns out not to be a wall.
                        this.planeToPickFrom = sp[i].SnapPlane;

                        // The snapped 3D object may be a part of the wall, so its own GUID, then
                        // its parent's and then its grandparent's are looked up.
                        IBaseObject baseObj = this.Document.FindBaseObjectByGuid(sp[i].SnapObject3D.GUID);
                        if(baseObj == null && sp[i].SnapObject3D.Parent != null)
                        {
                            baseObj = this.Document.FindBaseObjectByGuid(sp[i].SnapObject3D.Parent.GUID);
                            if (baseObj == null && sp[i].SnapObject3D.Parent.Parent != null)
                            {
                                baseObj = this.Document.FindBaseObjectByGuid(sp[i].SnapObject3D.Parent.Parent.GUID);
                            }
                        }

                        if(!(baseObj is BaseWall))
                        {
                            wallNotHit = true;
                        }
                        else
                        {
                            BaseWall wall = (BaseWall)baseObj;
                            // FacadeManager fills wallSideData with the wall sides lying in the
                            // snapped plane, starting from this wall.
                            FacadeManager.GetWallsInPlane(this.wallSideData, this.document,
                                                                            this.planeToPickFrom,
                                                                            typeof(BaseWall),
                                                                            false,
                                                                            wall);
                            wallNotHit = false;
                            break;
                        }
                    }
                }
            }

            // The list is emptied when the last plane entry examined was not a wall or when
            // nothing snapped at all.
            if(wallNotHit || sp == null || sp.Count == 0)
            {
                this.ClearWallSideData();
            }

            return base.OnMouseMove(sender, e, viewMap);
        }

        public override void Menu_DoneClick(object sender, EventArgs e)
        {
            // Done treats the current mouse point as if it were clicked, so the result is built
            // before the base handling runs.
            this.TransferPoint(this.currentPoint);
            base.Menu_DoneClick(sender, e);
        }

        private void ClearWallSideData()
        {
            // Walls leave transparent display before the list is emptied.
            foreach (WallSideData wsd in this.wallSideData)
            {
                wsd.Wall.TransparentVisualization = false;
            }

            this.wallSideData.Clear();
        }

        private void CreatePolyList()
        {
            this.polyList = FacadeManager.CreateWallsInPlanePolys(this.wallSideData, 0);

            List<Guid> wallGuids = new List<Guid>();
            // Wall guids are returned only when the outlines enclose some area. An empty result
            // yields no object, so the tool keeps waiting.
            if(this.polyList.Area > 0)
            {
                wallGuids.AddRange(this.wallSideData.Select(wallSide => 
                                                    wallSide.Wall.ObjectGuid));
            }

            this.ResultingObject = this.polyList.Area > 0 ? new ResultingWallData(this.polyList, wallGuids, true) : null;

            // Side data is cleared once the polygons are built, so a repeated call starts from an
            // empty list.
            this.ClearWallSideData();
        }
        #endregion

        #region interface methods

        /// <summary>
        /// Handles key down events. If the base handler finishes the tool, the resulting
        /// polygons are created.
        /// </summary>
        /// <param name="sender">Type unknown</param>
        /// <param name="e">KeyEventArgs</param>
        /// <param name="viewMap">view mapping</param>
        public override Tool.Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            Tool.Result result = base.OnKeyDown(sender, e, viewMap);

            // finish
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
            {
                // When the base handler finishes, the polygons are built; without area the finish
                // is turned back into Standard.
                this.CreatePolyList();

                if (this.ResultingObject == null)
                {
                    return Result.Standard;
                }

                return Result.FinishedWithResult;
            }

            return result;
        }
        #endregion
        #region properties

        /// <summary>
        /// the snap plane for testing
        /// </summary>
        internal CyMath.Plane snapPlane
        {
            get { return this.planeToPickFrom; }
        }

        /// <summary>
        /// Pickplane min level.
        /// </summary>
        public double MinLevel
        {
            get { return this.pmLevel; }
            set { this.pmLevel = value; }

        }

        public override void SetStatusbarText()
        {
            CyCore.Application.StatusbarText = CyCore.ResourceHelper.GetString("strStatusToolChoosePlane")
                + " " + CyCore.ResourceHelper.GetString("strStatusToolChooseMultiPlane");
        }
        #endregion

        #region fields
        /// <summary>
        /// This state is shared between mouse moves, which fill it, and CreatePolyList, which
        /// consumes and clears it.
        /// </summary>
        private readonly List<WallSideData> wallSideData;
        private CyMath.Plane planeToPickFrom;
        protected Poly3ExList polyList;
        private double pmLevel;
        #endregion

        #region declaration
        /// <summary>
        /// Result handed on when the tool finishes: the polygons, the GUIDs of the walls used, and
        /// whether openings are included, which CreatePolyList always sets to true.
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
            public List<Guid> WallGuids  { get; private set; }

            public bool WithOpenings { get; private set; }
        }
        #endregion
    }
    #endregion
}
