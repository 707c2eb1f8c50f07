/*
 * Lets the user lengthen one end of an existing wall interactively. The first accepted point picks
 * the wall and the end nearest to it, stores the opposite end as the fixed start, collects the
 * walls meeting the chosen end and swaps in the extend cursor. Mouse moves and the optional
 * ToolExtendWallControl then move the target end. A further point, or Finish with a Finished
 * result, hands the old and new center lines to the document as a reshape. The fields wall,
 * wallStartPoint, wallPoint2, wallDirection and startAtP1 carry the state between these steps, and
 * DetachFromWall resets most of them so the tool goes back to choosing a wall.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Collections;

namespace Torvolio.CaltaRa.Elements.Wall
{
    #region ExtendWallTool

    /// <summary>
    /// Tool for interactive wall extensions
    /// </summary>
    public class ExtendWallTool : ChooseWallTool, ISnapableTool
    {
        #region fields

        /// <summary>
        /// Reference to the wall to be extended
        /// </summary>
        protected BaseWall wall;

        /// <summary>
        /// Collection of all walls involved in intersection
        /// </summary>
        protected BaseObjectCollList allWalls = new BaseObjectCollList();

        /// <summary>
        /// Target end of the extension. The first point sets it to the foot of the click on the
        /// center line; later the cursor's second point or the options control (through the
        /// WallPoint2 setter) replaces it. DetachFromWall reads it but does not reset it.
        /// </summary>
        Vector3 wallPoint2;

        /// <summary>
        /// Read in TransferPoint to decide whether a ToolExtendWallControl is created for typing
        /// the length.
        /// </summary>
        readonly bool showOptionsControl;

        /// <summary>
        /// Start of extend direction
        /// </summary>
        protected Vector3 wallStartPoint;

        /// <summary>
        /// Extend direction normalized
        /// </summary>
        protected Vector2 wallDirection;

        /// <summary>
        /// Flag if wall is to be extended at P1
        /// </summary>
        protected bool startAtP1;

        #endregion

        #region construction

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="doc">Current document</param>
        /// <param name="foil">Current drawing foil</param>
        /// <param name="undoText">Undoable action name</param>
        /// <param name="showOptionsControl">Flag if the options control is shown</param>
        /// <param name="theWall">The wall to be extended (can be set to <c>null</c>)</param>
        /// <param name="wallStartPoint">The extend wall start point</param>
        public ExtendWallTool(Document doc, BFoil foil, string undoText, bool showOptionsControl,
                                BaseWall theWall, Vector3 wallStartPoint) :
            base(doc, foil, undoText, ChooseType.Wall)
        {
            this.exclusivityMode = ExclusiveMode.With;
            this.showOptionsControl = showOptionsControl;

            // The choose-object constraint on top of the stack is replaced by
            // ToolConstraintExtendWall, which accepts points only while Wall is still null, so it
            // stops acting once a wall has been picked.
            if (this.ToolConstraintStack.Peek() is ToolConstraintChooseObject)
            {
                this.ToolConstraintStack.Pop();
            }
            this.ToolConstraintStack.Push(new ToolConstraintExtendWall());

            // CurrentWall is the wall under the cursor, used for the arrow cursor and nearest-end
            // choice, while wall stays null until TransferPoint accepts the first point; many
            // methods branch on wall being null.
            this.CurrentWall = theWall;
            this.wall = null;

            this.wallStartPoint = wallStartPoint;
            // Without a wall the direction stays null; OnMouseMove, OnCurrentObjectChanged and
            // CreateCursorLines3D fill it in from the nearest end.
            this.wallDirection = theWall != null ? new Vector2(theWall.Direction) : null;
        }

        #endregion

        #region methods

        /// <summary>
        /// Finish this tool
        /// </summary>
        /// <param name="aborted">True if aborted, false if not</param>
        public override Tool.Result Finish(bool aborted)
        {
            Tool.Result result = base.Finish(aborted);

            // we have to screw back the extended part, because we use
            // reshaping for "resizing"
            if (!aborted && ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Finished))
            {
                // Only a non-aborted result of the Finished kind commits the extension; any other
                // result skips the reshape.
                this.DetachFromWall();
            }

            return result;
        }

        /// <summary>
        /// Performs actions when tool is activated
        /// </summary>
        public override void OnActivate()
        {
            base.OnActivate();

            // switch on show top view edges for all concerned walls
            this.ShowTopViewEdgesBla(true);
        }

        /// <summary>
        /// Performs actions when tool is deactivated
        /// </summary>
        /// <param name="result">Tool result</param>
        public override void OnDeactivate(Tool.Result result)
        {
            // Views are updated before the edges are hidden, because ShowTopViewEdgesBla does not
            // update views itself.
            base.OnDeactivate(result);

            // update view
            this.UpdateAllViews(ViewUpdateReason.GeometryModified);

            // switch off show top view edges for all concerned walls
            this.ShowTopViewEdgesBla(false);
        }

        /// <summary>
        /// Called when the user changes the mouse position
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Mouse event arguments</param>
        /// <param name="viewMap">Current view mapping</param>
        public override Tool.Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
        {
            // get special result
            Tool.Result result = base.OnMouseMove(sender, e, viewMap);

            // With no wall under the cursor the base result is passed through; otherwise the
            // method returns Standard.
            if (this.CurrentWall == null)
            {
                return result;
            }

            // set wall length info
            ToolExtendWallControl extWallCtl = null;
            // optionsControl exists only after the first point, and only when showOptionsControl
            // was set.
            if (this.optionsControl != null)
            {
                extWallCtl = this.optionsControl as ToolExtendWallControl;
            }
            if (extWallCtl != null)
            {
                // The shown length runs from p1 to the foot of the cursor on the center line.
                // Example: center line (0,0)-(10,0) and cursor (4,3) give foot (4,0) and length 4.
                Vector3 pp = this.CurrentWall.CenterLine.PerpendicularPoint(this.currentPoint);
                extWallCtl.CurrentLength = this.CurrentWall.CenterLine.p1.GetDistanceTo(pp);
            }

            // store wall direction
            double dist1 = this.CurrentWall.CenterLine.p1.GetDistanceTo(this.currentPoint);
            double dist2 = this.CurrentWall.CenterLine.p2.GetDistanceTo(this.currentPoint);
            Vector2 direction;
            // The end nearer to the cursor is the one to extend, and the direction points outward
            // from it, so at p1 it is the wall direction inverted. Equal distances choose p2.
            if (dist1 < dist2)
            {
                direction = new Vector2(this.CurrentWall.Direction.Inverted());
                this.startAtP1 = true;
            }
            else
            {
                direction = new Vector2(this.CurrentWall.Direction);
                this.startAtP1 = false;
            }
            // Views are redrawn only when the outward direction flips, not on every move.
            if (this.wallDirection == null || !this.wallDirection.NearEqual(direction))
            {
                this.wallDirection = direction;
                this.UpdateAllViews(ViewUpdateReason.OrientationModified);
            }

            return Tool.Result.Standard;
        }

        /// <summary>
        /// Sets statusbar text
        /// </summary>
        public override void SetStatusbarText()
        {
            // Before a wall is picked the base text for choosing an object is shown.
            if (this.wall == null)
            {
                base.SetStatusbarText();
                return;
            }

            if (this.cursor == null)
            {
                return;
            }

            ExtendWallCursor wallCursor = this.Cursor as ExtendWallCursor;
            if (wallCursor == null)
            {
                return;
            }

            // Cursor point 1 is the fixed opposite end and point 2 the foot of the mouse on the
            // center line, so the status shows the whole new wall length, rounded to two decimals.
            wallCursor.CurrentWallPoint1.CopyValuesFrom(this.wallStartPoint);
            wallCursor.CurrentWallPoint2.CopyValuesFrom(this.wall.CenterLine.PerpendicularPoint(this.currentPoint));
            double length = wallCursor.CurrentWallPoint1.GetDistanceTo(wallCursor.CurrentWallPoint2);
            CyCore.Application.StatusbarText = string.Format("{0}; {1}: {2,6:F2})",
                                                            ResourceHelper.GetString("strStatusExtendWall"),
                                                            CyCore.ResourceHelper.GetString("strStatusToolLength"),
                                                            CyMath.Util.Round(length, 2));
        }

        /// <summary>
        /// Transfers a point to the next tool in toolserie
        /// </summary>
        /// <param name="point">The point to be transfered</param>
        protected override Tool.Result TransferPoint(Vector3 point)
        {
            ExtendWallCursor wallCursor = this.cursor as ExtendWallCursor;

            base.TransferPoint(point);

            // The first point picks the wall and its nearest end; later points either finish the
            // tool or commit the extension.
            if (this.wall == null)
            {
                this.wall = this.CurrentWall;
                double dist1 = this.wall.CenterLine.p1.GetDistanceTo(point);
                double dist2 = this.wall.CenterLine.p2.GetDistanceTo(point);
                Vector3 tp = this.wall.CenterLine.PerpendicularPoint(point); 

                if (dist1 < dist2)
                {
                    // An end with a fixed intersection cannot be extended: the pick is dropped and
                    // the tool keeps waiting for another wall.
                    if (this.wall.HasFixedIntersection(true))
                    {
                        this.wall = null;

                        return Tool.Result.Standard;
                    }

                    this.startAtP1 = true;
                    // The start point is the opposite, unchanged end. Example: center line
                    // (0,0)-(10,0), click at (1,0.5): dist1 ≈ 1.12 < dist2 ≈ 9.01, so start is
                    // (10,0), wallPoint2 is the foot (1,0), direction is (-1,0), and the options
                    // control shows length 9.
                    this.wallStartPoint = new Vector3(this.wall.CenterLine.p2);
                    this.wallPoint2 = tp;
                    this.wallDirection = new Vector2(this.wall.Direction.Inverted());
                }
                else
                {
                    if (this.wall.HasFixedIntersection(false))
                    {
                        this.wall = null;
                        return Tool.Result.Standard;
                    }

                    this.startAtP1 = false;
                    this.wallStartPoint = new Vector3(this.wall.CenterLine.p1);
                    this.wallPoint2 = tp;
                    this.wallDirection = new Vector2(this.wall.Direction);
                }

                // Create the control
                if (this.showOptionsControl)
                {
                    ToolExtendWallControl toolWallControl = new ToolExtendWallControl(this);

                    toolWallControl.CurrentLength = this.wallStartPoint.GetDistanceTo(this.wallPoint2);
                    this.optionsControl = toolWallControl;
                }

                // AttachToWall must run before ShowTopViewEdgesBla, because the latter works on
                // the allWalls list the former fills. UpdateViewsAndCursor then creates an
                // ExtendWallCursor because wall is now set.
                this.AttachToWall(this.startAtP1);
                this.ShowTopViewEdgesBla(true);
                this.UpdateViewsAndCursor();

                if (wallCursor != null)
                {
                    wallCursor.CurrentWallPoint1.CopyValuesFrom(this.wallStartPoint);
                    wallCursor.CurrentWallPoint2.CopyValuesFrom(point);
                }

                // Snapping on the chosen wall is switched on here; DetachFromWall sets the flags
                // back to None.
                this.adjustAtObjectFlags = SnapOnObjectFlags.TransferParentControlPts | SnapOnObjectFlags.TransferFull;

                return Tool.Result.Standard;
            }
            else if (this.document.DocUndoManager.CurrentEntry != null)
            {
                // When the undo manager has a current entry, the point finishes the tool, and
                // Finish then runs DetachFromWall.
                return Tool.Result.Finished;
            }

            // A drag of zero length, where both cursor points are nearly equal, is ignored and the
            // wall stays picked.
            if (wallCursor != null  && wallCursor.CurrentWallPoint1.NearEqual(wallCursor.CurrentWallPoint2))
            {
                return Tool.Result.Standard;
            }

            // Otherwise the cursor's second point becomes the target and the wall is reshaped at
            // once, after which the tool goes back to picking a wall.
            this.wallPoint2 = wallCursor?.CurrentWallPoint2;
            this.DetachFromWall();
            return Tool.Result.Standard;
        }

        /// <summary>
        /// Creates an appropriate cursor for the tool from
        /// a foot point on the UXY plane of the current view map.
        /// </summary>
        /// <param name="viewMap">Current view mapping</param>
        protected override void CreateCursorLines3D(IViewMapGeo viewMap)
        {
            base.CreateCursorLines3D(viewMap);
            // The default form cursor is restored on each rebuild; it becomes the 'No' cursor
            // below when the end cannot be extended.
            this.FormCursor = Cursors.Default;

            if (this.CurrentWall == null)
            {
                this.Cursor.Lines3DClear();
                return;
            }

            // for better performance, we extract these members once
            bool allowed = true;
            Vector2 p1;
            Vector2 p2;
            Vector2 cp;
            if (this.startAtP1)
            {
                if (this.CurrentWall.HasFixedIntersection(true))
                {
                    allowed = false;
                }

                // Top-view corners 3 and 0 are paired with the p1 end, and corners 1 and 2 with
                // the p2 end.
                p1 = new Vector2(this.CurrentWall.TopViewEdges[3]);
                p2 = new Vector2(this.CurrentWall.TopViewEdges[0]);
                cp = new Vector2(this.CurrentWall.CenterLine.p1);

                if (this.wallDirection == null)
                {
                    this.wallDirection = new Vector2(this.CurrentWall.Direction.Inverted());
                }
            }
            else
            {
                if (this.CurrentWall.HasFixedIntersection(false))
                {
                    allowed = false;
                }

                p1 = new Vector2(this.CurrentWall.TopViewEdges[1]);
                p2 = new Vector2(this.CurrentWall.TopViewEdges[2]);
                cp = new Vector2(this.CurrentWall.CenterLine.p2);

                if (this.wallDirection == null)
                {
                    this.wallDirection = new Vector2(this.CurrentWall.Direction);
                }
            }

            // The corners are shifted half a thickness outward and the center point one and a
            // half, which draws an arrowhead whose tip lies one thickness beyond the corners.
            // Example: thickness 0.3 shifts the corners by 0.15 and the tip by 0.45.
            p1.AddToPoint(this.CurrentWall.Thickness * 0.5, this.wallDirection);
            p2.AddToPoint(this.CurrentWall.Thickness * 0.5, this.wallDirection);
            cp.AddToPoint(this.CurrentWall.Thickness * 1.5, this.wallDirection);

            if(allowed)
            {          
                // Both arrow lines lie at the wall's LowerLevel height.
                CyMath.Geo3D.Line3 geo3D = new CyMath.Geo3D.Line3(new Vector3(p1, this.CurrentWall.LowerLevel), 
                                                            new Vector3(cp, this.CurrentWall.LowerLevel));
                this.Cursor.Lines3DAddLine(geo3D);
            
                geo3D = new CyMath.Geo3D.Line3(new Vector3(p2, this.CurrentWall.LowerLevel), 
                                                    new Vector3(cp, this.CurrentWall.LowerLevel));
                this.Cursor.Lines3DAddLine(geo3D);
            }
            else
            {
                // An end with a fixed intersection gets no arrow, only the 'No' form cursor.
                this.FormCursor = Cursors.No;
            }
        }

        /// <summary>
        /// Called when the current object has changed.
        /// </summary>
        protected override void OnCurrentObjectChanged()
        {
            base.OnCurrentObjectChanged();

            if (this.CurrentWall != null)
            {
                // store wall direction
                double dist1 = this.CurrentWall.CenterLine.p1.GetDistanceTo(this.currentPoint);
                double dist2 = this.CurrentWall.CenterLine.p2.GetDistanceTo(this.currentPoint);
                Vector2 direction;
                // This is the same nearest-end choice as in OnMouseMove, but here the views are
                // updated every time, even when the direction is unchanged.
                if (dist1 < dist2)
                {
                    direction = new Vector2(this.CurrentWall.Direction.Inverted());
                    this.startAtP1 = true;
                }
                else
                {
                    direction = new Vector2(this.CurrentWall.Direction);
                    this.startAtP1 = false;
                }
                if (this.wallDirection == null ||
                    !this.wallDirection.NearEqual(direction))
                {
                    this.wallDirection = direction;
                }
            }

            this.UpdateAllViews(ViewUpdateReason.OrientationModified);
        }

        /// <summary>
        /// Reshapes the wall to its final shape.
        /// </summary>
        private void DetachFromWall()
        {
            // There is nothing to commit before a wall is picked and a target set.
            if (this.wall == null || this.wallPoint2 == null)
            {
                return;
            }

            // disable all view managers
            bool reactivate = this.document.DisableAllViewMans(ViewManEnableToggleFlags.Insert);

            // The finally block re-enables view managers only if this call disabled them, and
            // always clears the pick state, so the tool returns to choosing a wall even if the
            // reshape throws.
            try
            {
                // create oldGeo3D and newGeo3D
                CyMath.Geo3D.Line3 oldGeo3D = new CyMath.Geo3D.Line3(this.wall.CenterLine);
                CyMath.Geo3D.Line3 newGeo3D = new CyMath.Geo3D.Line3(oldGeo3D);
                // The new center line keeps the wall's own orientation: if the extension points
                // along Direction the fixed start stays p1, otherwise it stays p2. Example: wall
                // (0,0)-(10,0), start (10,0), target (-3,0): ExtendDirection is (-1,0), so the new
                // line is (-3,0)-(10,0).
                if (this.ExtendDirection.NearEqual(this.wall.Direction))
                {
                    newGeo3D.p1 = new Vector3(this.wallStartPoint);
                    newGeo3D.p2 = new Vector3(this.wallPoint2);
                }
                else
                {
                    newGeo3D.p2 = new Vector3(this.wallStartPoint);
                    newGeo3D.p1 = new Vector3(this.wallPoint2);
                }

                // event data reshaped
                BaseObjectEventDataReshaped eventData = new BaseObjectEventDataReshaped(oldGeo3D, newGeo3D);

                this.document.ReshapeObject(this.wall, eventData, true);

               // After reshaping, the wall is shown opaque again.
               this.wall.TransparentVisualization = false;
            }
            finally
            {
                // re-enable view manager
                if (reactivate)
                {
                    this.document.EnableAllViewMans(true);
                }

                this.wall = null;
                this.wallStartPoint = null;
                this.adjustAtObjectFlags = SnapOnObjectFlags.None;
                this.wallDirection = null;
                // allWalls is not cleared here, so this hides the edges of the walls collected by
                // AttachToWall; UpdateViewsAndCursor then restores the choose-object cursor
                // because wall is null.
                this.ShowTopViewEdgesBla(false);
                this.UpdateViewsAndCursor();
            }
        }

        /// <summary>
        /// Collects the wall and the walls intersecting it at the extended end.
        /// </summary>
        /// <param name="atP1">Flag if wall is to be extended at P1</param>
        private void AttachToWall(bool atP1)
        {
            // The list is rebuilt on every pick, and the chosen wall is always its first entry.
            this.allWalls.Clear();
            if (this.wall == null)
            {
                return;
            }

            this.allWalls.Add(this.wall);
            foreach (IntersectionWall intWall in this.wall.intersectedWalls)
            {
                // forget about between intersections
                BaseWall intBaseWall = this.document.FindBaseObjectByGuid(intWall.WallGuid) as BaseWall;

                // Walls whose GUID is not found in the document, and walls meeting this one
                // between its ends, are skipped.
                if (intBaseWall == null ||
                    intWall.Location == IntersectionLocation.Between)
                {
                    continue;
                }

                // Only walls meeting the end being extended are kept: Beginning for p1, End for
                // p2.
                if (atP1 && intWall.Location == IntersectionLocation.Beginning)
                {
                    this.allWalls.Add(intBaseWall);
                }
                if (!atP1 && intWall.Location == IntersectionLocation.End)
                {
                    this.allWalls.Add(intBaseWall);
                }
            }
        }

        /// <summary>
        /// Switches on/off 'ShowTopViewEdges' flag for all concerned walls.
        /// </summary>
        /// <param name="showTopViewEdges">On/Off flag</param>
        private void ShowTopViewEdgesBla(bool showTopViewEdges)
        {
            // disable all view managers
            bool reactivate = this.document.DisableAllViewMans(ViewManEnableToggleFlags.Insert);

            // Each wall is taken out of the view managers, its flag is changed and it is inserted
            // again. Errors are logged and not rethrown, and view managers are re-enabled only if
            // this call disabled them.
            try
            {
                foreach (IBaseObject bo in this.allWalls)
                {
                    BaseWall wall = (BaseWall)bo;
                    this.document.ViewManRemove(wall, false);
                    wall.ShowTopViewEdges = showTopViewEdges;
                    this.document.ViewManInsert(wall, false);
                }
            }
            catch(Exception e)
            {
                Logging.Log(this, e);
            }
            finally
            {
                // re-enable view manager
                if (reactivate)
                {
                    this.document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Updates views and cursor
        /// </summary>
        private void UpdateViewsAndCursor()
        {
            this.UpdateAllViews(ViewUpdateReason.GeometryModified);

            // The cursor type follows the pick state: an extend cursor once a wall is chosen, a
            // choose-object cursor otherwise.
            if (this.wall != null)
            {
                this.cursor = new ExtendWallCursor(this);
            }
            else
            {
                this.cursor = new CursorChooseObject(this);
            }
        }

        #endregion

        #region properties

        /// <summary>
        /// Current wall
        /// </summary>
        public BaseWall Wall
        {
            get { return this.wall; }
        }

        /// <summary>
        /// Current wall start point
        /// </summary>
        public Vector3 WallStartPoint
        {
            get { return this.wallStartPoint; }
        }

        /// <summary>
        /// Current wall direction
        /// </summary>
        public Vector2 WallDirection
        {
            get { return this.wallDirection; }
        }

        /// <summary>
        /// Determines the extend direction normalized
        /// </summary>
        public Vector3 ExtendDirection
        {
            get
            {
                // This is the normalized vector from the fixed start to the target, e.g. start
                // (10,0,0) and target (-3,0,0) give (-1,0,0). Both points must be set before it is
                // read.
                Vector3 dir = this.wallPoint2 - this.wallStartPoint;
                dir.Normalize();
                return dir;
            }
        }

        /// <summary>
        /// Current wall point2
        /// </summary>
        public Vector3 WallPoint2
        {
            get { return this.wallPoint2; }
            // ToolExtendWallControl writes WallStartPoint + length * ExtendDirection here while
            // the length is edited, e.g. start (10,0,0), direction (-1,0,0) and length 13 give
            // (-3,0,0).
            set { this.wallPoint2 = value; }
        }

        /// <summary>
        /// Gets the snap source object.
        /// </summary>
        public ISnapable SnapSource
        {
            // This is null until the first point picks a wall.
            get { return this.wall; }
        }

        /// <summary>
        /// Gets the restricted direction.
        /// </summary>
        public Vector3 RestrictedDir
        {
            // Snapping is restricted to the line of the extension.
            get { return this.ExtendDirection; }
        }

        /// <summary>
        /// Gets the snap options.
        /// </summary>
        public ToolSnapOptions SnapSnapOptions
        {
            get { return ToolSnapOptions.Default; }
        }

        #endregion
    }

    #endregion

    #region IntersectionInfo

    /// <summary>
    /// Holds one wall end (p1 when AtP1 is true) with a check point and an error type, plus helpers
    /// to trim that end and to measure how far a wall deviates from a multiple of 90 degrees.
    /// </summary>
    public class IntersectionInfo
    {
        public BaseWall Wall { get; }
        public bool AtP1 { get; }
        public Vector2 CheckPoint { get; }
        public IntersectionErrorType ErrorType { get; }

        public IntersectionInfo(BaseWall wall, bool atP1, Vector2 checkPoint, IntersectionErrorType errorType)
        {
            this.Wall = wall;
            this.AtP1 = atP1;
            this.CheckPoint = checkPoint;
            this.ErrorType = errorType;
        }

        /// <summary>
        /// Trim the wall to the center line intersection
        /// </summary>
        public void TrimWall()
        {
            // trim wall end to center line intersection
            Vector3 wallPoint = this.AtP1 ? this.Wall.CenterLine.p1 : this.Wall.CenterLine.p2;
            // Only x and y of the chosen center-line end are overwritten with the check point; z
            // keeps its value.
            wallPoint.x = this.CheckPoint.x;
            wallPoint.y = this.CheckPoint.y;
        }

        /// <summary>
        /// Returns, in radians, how far the wall direction lies from the nearest multiple of 90°
        /// between -270° and 270°, or 0 when no multiple is within the tolerance. Example: a
        /// direction of 92° with a 5° deviation falls in [85,95], so the result is 2° in radians;
        /// at 45° nothing matches and 0 is returned.
        /// </summary>
        public static double GetRotationAngle(BaseWall baseWall, double wallAngleDeviation)
        {
            double[] angleTolerances = new double[] { -270, -180, -90, 0, 90, 180, 270 };
            double angle = Util.RadiansToDegrees(baseWall.Direction.Angle);
            double angleTolerance = Util.RadiansToDegrees(wallAngleDeviation);

            // for 3d writing decreasing direction angles can occur
            if (angle <= -360 + angleTolerance)
            {
                // Angles at or below -360 plus the tolerance are moved up one turn, e.g. -358°
                // with a 5° tolerance becomes 2° and then matches 0°.
                angle += 360;
            }
            
            // Candidates are tried in array order, and the first within tolerance wins.
            for (int i = 0; i < angleTolerances.Length; i++)
            {
                if (angleTolerances[i] + angleTolerance >= angle &&
                    angleTolerances[i] - angleTolerance <= angle)
                {
                    angle = angle - angleTolerances[i];
                    return Util.DegreesToRadians(angle);
                }
            }

            return 0;
        }
    }

    #endregion
}
