/*
 * An interactive tool that collects a line strip or closed polygon of 3D points and turns it into
 * an OuterWall element. Points come in through TransferPoint and key input, and OnDataReceived may
 * instead deliver a ready-made Poly3 or a reference Plane. The list of planes keeps one reference
 * plane per picked point. Picked points and the cursor position are run through ViewMap3D
 * top-intersection queries that involve the terrain's scene node, which is kept in nullScene. When
 * input finishes, insertWall turns consecutive points into the Path lines of the shared
 * OuterWallProperties and inserts a new OuterWall built from the same property list that the
 * cursor reads.
 */
namespace Torvolio.PlugIns.Terrain.PathConstruction
{
    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements.Terrain;
    using Torvolio.CaltaRa.Model;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyVisu.Collections;
    using Torvolio.CyVisu.Geometry;
    using Torvolio.CyVisu.Public;
    using Torvolio.Plugins.Terrain;
    using ResourceHelper = Torvolio.Plugins.Terrain.ResourceHelper;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;

    public class OuterWallTool : ToolPolygon3D
    {
        /// <summary>
        /// True when the tool was created with showParamDialog; that flag also freezes the drawing
        /// direction and makes point input call CreateOptionsControl.
        /// </summary>
        private readonly bool preSetProfile;
        private readonly BasePropertiesCollList basePropertiesList;
        private Poly3 poly;
        /// <summary>
        /// Reference planes, one per polygon point in order; TransferPoint clears the list when it
        /// holds more entries than there are points.
        /// </summary>
        private readonly List<Plane> planes;
        private bool showRestrictionLines = true;
        private bool drawRestrictionLines;
        /// <summary>
        /// Cycled by ToggleInputMode and exposed through Mode.
        /// </summary>
        private InputMode mode;
        /// <summary>
        /// Visualization node of the environment's terrain object; VisuObject and NullScene both
        /// return it.
        /// </summary>
        private SceneNode nullScene;

        /// <summary>
        /// closedPoly selects a Regular polygon, otherwise a line strip. The global property list
        /// for OuterWall gets one OuterWallProperties only when it is empty, and the cursor
        /// receives this same list, so the cursor and the inserted wall read the same settings.
        /// </summary>
        public OuterWallTool(Document doc, BFoil foil, bool closedPoly, bool showParamDialog) : base(doc, foil, ResourceHelper.GetString("strInsertOuterWall"), null, ExclusiveMode.NonExclusive, closedPoly ? PolyType.Regular : PolyType.Linestrip)
        {
            this.preSetProfile = showParamDialog;
            this.adjustAtObjectFlags = SnapOnObjectFlags.All;
            this.drawRestrictionLines = this.showRestrictionLines;
            this.restrictToWorkingPlane = false;
            base.FreezeDirection = showParamDialog;
            this.basePropertiesList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(OuterWall), 0);
            if (this.basePropertiesList.Count == 0)
            {
                this.basePropertiesList.Add(new OuterWallProperties());
            }
            this.planes = new List<Plane>();
            this.OuterWallProps = this.basePropertiesList.GetTypedObject(typeof(OuterWallProperties)) as OuterWallProperties;
            BEnvironment environment = AECManager.GetEnvironment(base.Document);
            this.nullScene = environment.Terrain.TerrainObject.GetVisualizationObject() as SceneNode;
            base.cursor = new OuterWallCursor(this, this.basePropertiesList);
        }

        public override BasePropertiesCollList Properties
        {
            get
            {
                return this.basePropertiesList;
            }
        }

        public List<Plane> Planes
        {
            get
            {
                return this.planes;
            }
        }

        public override Result Finish(bool aborted)
        {
            this.UpdateAllViews(ViewUpdateReason.Force);
            Result result = base.Finish(aborted);
            // On a normal finish the wall is inserted, the points are cleared, and snapping and
            // constraints are reset for the next wall, and Finished is returned whatever the base
            // returned. On abort only the 3D cursor is cleared and the base result passes through.
            if (!aborted)
            {
                this.insertWall();
                this.Poly.Points.Clear();
                base.suppressSnapping = false;
                base.ToolConstraintStack.Clear();
                return Result.Finished;
            }
            base.cursor.ClearCursor3D();
            return result;
        }

        public override void OnDataReceived(Result result)
        {
            // A Plane only becomes the reference plane and, with preSetProfile, requests the
            // options control. A Poly3 is copied, stripped of unnecessary points and inserted as a
            // wall at once.
            if (base.resultingObject is Plane)
            {
                base.referencePlane = base.resultingObject as Plane;
                if (this.preSetProfile)
                {
                    this.CreateOptionsControl();
                }
            }
            else if (base.resultingObject is Poly3)
            {
                this.poly = base.resultingObject as Poly3;
                if (this.poly != null)
                {
                    this.Poly.CopyValuesFrom(this.poly);
                    this.Poly.RemoveUnnecessaryPoints();
                    // The reference plane comes from the source polygon's Tag and becomes null
                    // when the Tag is not a Plane.
                    base.referencePlane = this.poly.Tag as Plane;
                    this.planes.Clear();
                    // Pads the list with the reference plane to one entry per remaining point, so
                    // four points give four identical entries.
                    while (this.Poly.PointCount > this.planes.Count)
                    {
                        this.planes.Add(base.referencePlane);
                    }
                    this.insertWall();
                }
            }
            base.OnDataReceived(result);
        }

        protected override Result TransferPoint(Vector3 point)
        {
            base.leaveCursor = true;
            // Top-intersection query on the incoming point, with the terrain node, before the base
            // stores it.
            ViewMap3D.GetTopInterSectionPoint(point, null, null, null, this.nullScene);
            Result result = base.TransferPoint(point);
            // More planes than points means points were removed since they were recorded, so the
            // list starts over.
            if (this.planes.Count > this.Poly.PointCount)
            {
                this.planes.Clear();
            }
            // A finishing input with a valid polygon inserts the wall and ends input. Every other
            // case, including a finishing input on an invalid polygon, records the current
            // reference plane and reports FirstPointFinished.
            if ((ToolStack.Kind(result) == ToolStack.Kind(Result.Finished)) && this.Poly.IsValid)
            {
                this.insertWall();
                return Result.Finished;
            }
            if ((this.Poly.PointCount > 1) && this.preSetProfile)
            {
                this.CreateOptionsControl();
            }
            this.planes.Add(base.referencePlane);
            return Result.FirstPointFinished;
        }

        /// <summary>
        /// Splits the last edge into pieces of SegmentLength measured in plan and inserts the split
        /// points before the last point. For example, a plan length of 5 with SegmentLength 2
        /// inserts points at 2 and 4; the next step would reach 6, past 5, so the end point is
        /// queried again and the loop stops. This needs at least two points and a positive
        /// SegmentLength, which OnKeyDown checks, or splitDistance would never grow.
        /// </summary>
        private void subdividePolygon()
        {
            Line3 line = new Line3(this.Poly.Points[this.Poly.Points.Count - 2], this.Poly.Points[this.Poly.Points.Count - 1]);
            Line2 line2 = new Line2(line);
            double splitDistance = 0.0;
            ViewMap3D viewMap = null;
            // Uses the first view that has a ViewMap3D; with none, nothing is split.
            foreach (IView view in base.Document.Views)
            {
                if (view.ViewMap is ViewMap3D)
                {
                    viewMap = (ViewMap3D) view.ViewMap;
                    break;
                }
            }
            if (viewMap != null)
            {
                SceneNodeList excludedSceneNodes = ViewMap3D.GetExcludedSceneNodes(base.document, viewMap, null, null);
                while (splitDistance < line2.Length)
                {
                    if ((splitDistance + base.SegmentLength) > line2.Length)
                    {
                        // The next step would pass the end, so the end point gets its own
                        // intersection query and is written back into the last point.
                        Vector3 endPoint = new Vector3(line.p2);
                        ViewMap3D.GetTopInterSectionPoint(endPoint, viewMap, excludedSceneNodes, null, this.nullScene);
                        this.Poly.Points[this.Poly.PointCount - 1].CopyValuesFrom(endPoint);
                        break;
                    }
                    splitDistance += base.SegmentLength;
                    Vector3 splitPoint = new Vector3(line2.CreateCollinearPoint(splitDistance));
                    ViewMap3D.GetTopInterSectionPoint(splitPoint, viewMap, excludedSceneNodes, null, null);
                    // Inserting just before the last index keeps the end point last and the split
                    // points in order.
                    this.Poly.Points.Insert(this.Poly.PointCount - 1, splitPoint);
                }
            }
        }

        /// <summary>
        /// On cursor moves the OuterWallCursor is updated with the last ViewMap3D among the views,
        /// or with null when there is none.
        /// </summary>
        public override void UpdateAllViews(ViewUpdateReason reason)
        {
            if (reason == ViewUpdateReason.MoveCursor)
            {
                OuterWallCursor cursor = base.cursor as OuterWallCursor;
                if (cursor != null)
                {
                    ViewMap3D map = null;
                    foreach (IView view in base.Document.Views)
                    {
                        ViewMap3D graphicss = view.ViewMap as ViewMap3D;
                        if (graphicss != null)
                        {
                            map = graphicss;
                        }
                    }
                    cursor.Update(map);
                }
            }
            base.UpdateAllViews(reason);
        }

        protected override void UpdateCurrentFields(IViewMapGeo newViewMap, int newMousePosX, int newMousePosY)
        {
            SceneNodeList list;
            base.UpdateCurrentFields(newViewMap, newMousePosX, newMousePosY);
            // With a frozen direction and a restricted line, the current point is replaced by a
            // point on that line. The line is extended by 110 at both ends and cut with the plane
            // through the current point with normal Y, falling back to normal X and then Z when a
            // cut returns null.
            if (base.FreezeDirection && ((this.Poly.Points.Count > 1) && (base.RestrictedLine != null)))
            {
                Line3 line = new Line3(new Vector3(this.currentPoint.x - 100.0, this.currentPoint.y, this.currentPoint.z), new Vector3(this.currentPoint.x + 100.0, this.currentPoint.y, this.currentPoint.z));
                Poly3 item = new Poly3();
                item.Points.Add(new Vector3(line.p1.x, line.p1.y, -100.0));
                item.Points.Add(new Vector3(line.p2.x, line.p1.y, -100.0));
                item.Points.Add(new Vector3(line.p2.x, line.p1.y, 100.0));
                item.Points.Add(new Vector3(line.p1.x, line.p1.y, 100.0));
                item.Closed = true;
                Line3 line2 = new Line3(base.RestrictedLine);
                line2.Extend(110.0, 110.0);
                item.GetPolygonPlane();
                Vector3 point = line2.IntersectionPlaneNew(Vector3.unitY, this.currentPoint);
                if (point == null)
                {
                    point = line2.IntersectionPlaneNew(Vector3.unitX, this.currentPoint);
                    if (point == null)
                    {
                        point = line2.IntersectionPlaneNew(Vector3.unitZ, this.currentPoint);
                    }
                }
                this.currentPoint = point;
            }
            else
            {
                // Otherwise the current point goes through the top-intersection query with a node
                // list made of every terrain element not on a BFoilAEC foil, plus the terrain
                // node.
                list = new SceneNodeList();
                foreach (BaseTerrainElement element in base.Document.FindBaseObjectsByType<BaseTerrainElement>(true, null))
                {
                    if (!(element.Foil is BFoilAEC))
                    {
                        list.Add(element.GetVisualizationObject());
                    }
                }
                list.Add(this.nullScene);
                ViewMap3D.GetTopInterSectionPoint(this.currentPoint, null, null, list, null);
            }
        }

        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            // Escape clears leaveCursor before the base handles the key; every other path clears
            // it afterwards.
            if (e.KeyData == Keys.Escape)
            {
                base.leaveCursor = false;
            }
            Result result = base.OnKeyDown(sender, e, viewMap);
            // A finishing key subdivides the last edge when a segment length is set, then inserts
            // the wall.
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
            {
                if (base.SegmentLength > 0.0)
                {
                    this.subdividePolygon();
                }
                this.insertWall();
                return Result.Finished;
            }
            // ReExecute drops the constraints; an emptied polygon also drops them and turns
            // snapping back on.
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.ReExecute))
            {
                base.ToolConstraintStack.Clear();
            }
            else if (this.Poly.Points.Count == 0)
            {
                base.suppressSnapping = false;
                base.ToolConstraintStack.Clear();
            }
            base.leaveCursor = false;
            return result;
        }

        /// <summary>
        /// Rebuilds the shared Path from consecutive point pairs, so n points give n−1 lines (four
        /// points give three) and no closing edge is added for a closed polygon. It then builds the
        /// OuterWall from the property list and inserts it, and does nothing if the list holds no
        /// OuterWallProperties.
        /// </summary>
        private void insertWall()
        {
            OuterWallProperties typedObject = this.basePropertiesList.GetTypedObject(typeof(OuterWallProperties)) as OuterWallProperties;
            if (typedObject != null)
            {
                typedObject.Path.Clear();
                for (int i = 0; i < (this.Poly.Points.Count - 1); i++)
                {
                    typedObject.Path.Add(new Line3(this.Poly.Points[i], this.Poly.Points[i + 1]));
                }
                OuterWall element = new OuterWall(base.document, this.basePropertiesList);
                element.ConstructSolidGeometry();
                // The wall goes under the tool's foil when the foil shell lists that foil,
                // otherwise directly under the foil shell.
                base.document.Insert(element, base.Document.FoilShell.BaseObjectList.Contains(base.Foil) ? base.Foil : base.Document.FoilShell, undoText);
                base.cursor.ClearCursor3D();
            }
        }

        /// <summary>
        /// Has no body, so the CreateOptionsControl calls in this class show nothing.
        /// </summary>
        protected override void CreateOptionsControl()
        {
        }

        public override void OnDeactivate(Result result)
        {
            // After the base, the cursor's scene node is emptied of lines and children and
            // released, then views are redrawn with DeactivateTool.
            base.OnDeactivate(result);
            OuterWallCursor cursor = base.cursor as OuterWallCursor;
            if ((cursor != null) && (cursor.VisuObject != null))
            {
                cursor.VisuObject.Lines3D.Clear();
                cursor.VisuObject.RemoveChildren();
                SceneManager.DisposeSceneNode(cursor.VisuObject);
            }
            this.UpdateAllViews(ViewUpdateReason.DeactivateTool);
        }

        public override void ToggleInputMode()
        {
            // Cycles Axis, Left, Right and back to Axis, then redraws the cursor.
            this.mode = (InputMode) (this.mode + 1);
            if (this.mode > InputMode.Right)
            {
                this.mode = InputMode.Axis;
            }
            this.UpdateAllViews(ViewUpdateReason.MoveCursor);
        }

        public InputMode Mode
        {
            get
            {
                return this.mode;
            }
        }

        public OuterWallProperties OuterWallProps { get; set; }

        public OuterWall AffectedWall { get; set; }

        public double CurrentWallSideLength { get; set; }

        /// <summary>
        /// The plan distance from the last point of the wall to the cursor (0 before the first
        /// point).
        /// </summary>
        public double CurrentDistance
        {
            // For example, a last point at (0, 0, 7) and a cursor at (3, 4, 0) give 5; heights are
            // ignored.
            get { return this.Poly.PointCount > 0 ? new Vector2(this.Poly.Points[this.Poly.PointCount - 1]).GetDistanceTo(new Vector2(this.CurrentPoint)) : 0.0; }
        }

        /// <summary>
        /// The scene node of the terrain that the wall follows.
        /// </summary>
        internal SceneNode VisuObject
        {
            get { return this.nullScene; }
        }

        internal SceneNode NullScene
        {
            get
            {
                return this.nullScene;
            }
        }

        public enum InputMode
        {
            Axis,
            Left,
            Right
        }
    }
}
