/*
 * Two interactive measuring tools that turn picked points into a BMeasuring object in the view map
 * where picking began. The polygon tool hands points to ToolPolygon; whenever the base reports
 * Done, through a point, a key or Finish, it removes the previous measuring, inserts a new one and
 * returns GoOn so the tool stays active. The angle tool hands points to ToolAngle and builds a
 * three-point polyline once three points exist. Each tool subscribes to DocumentWriting in its
 * constructor and unsubscribes in OnDeactivate; the handler removes the measuring before the
 * document is written. The first mouse-down records startViewMap, which every later removal and
 * insertion uses.
 */
using System;
using System.Text;
using System.Windows.Forms;

using Torvolio.CyGUI;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Resources;


namespace Torvolio.CyCore.Measuring {
    // --------------------- MeasuringToolPolygon ---------------------
    public class MeasuringToolPolygon : ToolPolygon {

        // property from permanent measuring
        private MeasuringProperties newMeasuringProperties;
        /// <summary>
        /// Always set to Polygon in the constructor and passed on to each BMeasuring this tool
        /// creates.
        /// </summary>
        private MeasuringType newMeasuringType;

        // --- constructor ---
        public MeasuringToolPolygon(Document doc, BFoil foil)
            : base(doc, foil, ResourceHelper.GetString("strMeasuring"), new CursorMeasuringPolygon(null), 
            ExclusiveMode.Exclusive, PolyType.Open) {
            // Turns off the base tool's working-plane restriction for the picked points.
            this.restrictToWorkingPlane = false;

            // find existing properties for measuring and copy reference
            this.newMeasuringProperties = ((MeasuringProperties)Application.BaseProps.FindBaseProperties(typeof(BMeasuring), 0)) 
                ?? new MeasuringProperties();

            // necessary transient setting
            Application.DocManager.DocumentWriting += new DocumentCancelEventHandler(DocManager_DocumentWriting);

            this.newMeasuringType = MeasuringType.Polygon;
        }

        /// <summary>
        /// Removes the measuring from startViewMap when a document write starts; the cancel
        /// arguments are left untouched.
        /// </summary>
        private void DocManager_DocumentWriting(DocumentCancelEventArgs e) {
            Measuring.RemoveExistingMeasuring(document, this.startViewMap, foil);
        }

        /// <summary>
        /// Only Done is intercepted: it creates the measuring and becomes GoOn, so picking
        /// continues; other results pass through.
        /// </summary>
        protected override Result TransferPoint(Vector3 point) {
            Result result = base.TransferPoint(point);
            if (result == Result.Done) {
                CreateMeasuringObject();
                result = Result.GoOn;
            }
            return result;
        }

        /// <summary>
        /// Removing a new delegate instance works because delegate removal matches on target and
        /// method, which undoes the constructor's subscription.
        /// </summary>
        public override void OnDeactivate(Result result) {
            Application.DocManager.DocumentWriting -= new DocumentCancelEventHandler(DocManager_DocumentWriting);
            Measuring.RemoveExistingMeasuring(document, this.startViewMap, foil);
            base.OnDeactivate(result);
        }

        /// <summary>
        /// The old measuring is removed before the base finishes, so an aborted finish leaves no
        /// measuring behind. ClearCursor then redraws the views without the cursor.
        /// </summary>
        public override Result Finish(bool aborted) {
            Measuring.RemoveExistingMeasuring(document, this.startViewMap, foil);
            Result result = base.Finish(aborted);
            if (result == Result.Done) {
                CreateMeasuringObject();
                result = Result.GoOn;
            }
            UpdateAllViews(ViewUpdateReason.ClearCursor);
            return result;
        }

        /// <summary>
        /// A measuring object is created only when the current view map is 2D, but the points are
        /// cleared either way. That leaves Points.Count at 0, so the next mouse-down picks the view
        /// map again.
        /// </summary>
        private void CreateMeasuringObject() {
            // delete 
            Measuring.RemoveExistingMeasuring(this.document, this.startViewMap, foil);
			if (this.currentViewMap is ViewMap2D) {
				// If the last click repeats the first point, for example (0,0), (4,0), (4,3),
				// (0,0), the polygon is marked closed.
				if (this.Poly.Points[0].Equals(this.Poly.Points[this.Poly.PointCount - 1])) {
                    this.Poly.Closed = true;
                }
                BMeasuring measuring = new BMeasuring(document, true, this.Poly, newMeasuringType, newMeasuringProperties);

                // The measuring is inserted with UndoMode.None.
                document.InsertExclusively(measuring, startViewMap, Document.UndoMode.None);
            }
            this.Poly.Points.Clear();
        }

        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap) {
            Result result = base.OnKeyDown(sender, e, viewMap);
            if (result == Result.Done) {
                this.CreateMeasuringObject();
                result = Result.GoOn;
            }
            return result;
        }

        // --- onmousedown ---
        public override Result OnMouseDown(object sender, MouseEventArgs e, IViewMapGeo viewMap) {
            // first one sets viewmap
            if (this.Poly.Points.Count == 0) {
				// gets viewmap out of undermouse position
                IViewMap startViewMap = Application.ActiveViewMap;
                // The local variable shadows the field; storing it here fixes the view map that
                // later removals and insertions use.
                this.startViewMap = startViewMap;
                // start work here already, otherwise zero point is visible
                return base.OnMouseDown(sender, e, startViewMap as IViewMapGeo);
            } else {
                return base.OnMouseDown(sender, e, viewMap);
            }
        }
    }


    // --------------------- MeasuringToolAngle ---------------------
    public class MeasuringToolAngle : ToolAngle, IRefPointTool {
        /// <summary>
        /// The last argument asks ToolAngle for three points: the vertex, a point on the reference
        /// leg and the target point.
        /// </summary>
        public MeasuringToolAngle(Document doc, BFoil foil)
            : base(doc, foil, ResourceHelper.GetString("strMeasuring"), new CursorAngle(null), 3) {
            // the cursor is made before the tool: it draws for this tool
            this.cursor.Tool = this;
            this.restrictToWorkingPlane = false;
            Application.DocManager.DocumentWriting += new DocumentCancelEventHandler(DocManager_DocumentWriting);
        }

        private void DocManager_DocumentWriting(DocumentCancelEventArgs e) {
            Measuring.RemoveExistingMeasuring(document, this.startViewMap, foil);
        }

        /// <summary>
        /// The base stores the point first; the measuring is built only once the third point is
        /// present.
        /// </summary>
        protected override Result TransferPoint(Vector3 point) {
            Result result = base.TransferPoint(point);
            if (this.Points.Count == 3) {
                // find existing properties for measuring and copy reference
                MeasuringProperties measuringProperties = ((MeasuringProperties)Application.BaseProps.FindBaseProperties(typeof(BMeasuring), 0)) ?? new MeasuringProperties();
                // create polys
                Line3 arrow = new Line3(this.Points[0], this.Points[1]);
                // The first leg goes from the vertex to point 1 and the second from the vertex to
                // point 2. Extend receives their length difference; for legs of 2 and 5 that is 3.
                Line3 dist = new Line3(this.Points[0], this.Points[2]);
                arrow.Extend(0, dist.Length - arrow.Length);
                // The point order is reference end, vertex, target, so the vertex lies in the
                // middle of the polyline.
                Poly3 poly = new Poly3();
                poly.Points.Add(arrow.p2);
                poly.Points.Add(this.Points[0]);
                poly.Points.Add(this.Points[2]);
                // delete
                if (!measuringProperties.Permanent) {
                    Measuring.RemoveExistingMeasuring(this.document, this.startViewMap, foil);
                }
                BMeasuring measuring = new BMeasuring(document, true, poly, MeasuringType.Angle, measuringProperties);

                document.InsertExclusively(measuring, startViewMap, Document.UndoMode.None);

                // reset
                this.Count = 0;
                // Count and Points are both reset so that OnMouseDown sees Count 0 and re-reads
                // the active view map for the next angle.
                this.Points.Clear();
                // go on
                result = Result.GoOn;
            }
            return result;
        }

        public override void OnDeactivate(Result result) {
            Application.DocManager.DocumentWriting -= new DocumentCancelEventHandler(DocManager_DocumentWriting);
            Measuring.RemoveExistingMeasuring(document, this.startViewMap, foil);
            base.OnDeactivate(result);
        }

        // --- onmousedown ---
        public override Result OnMouseDown(object sender, MouseEventArgs e, IViewMapGeo viewMap) {
            // first one sets viewmap
            if (this.Count == 0) {
                // gets viewmap out of undermouse position
                IViewMap startViewMap = Application.ActiveViewMap;
                this.startViewMap = startViewMap;
                // start work here already, otherwise zero point is visible
                return base.OnMouseDown(sender, e, startViewMap as IViewMapGeo);
            } else {
                return base.OnMouseDown(sender, e, viewMap);
            }
        }

        /// <summary>
        /// The vertex (the first picked point) serves as the reference point; it is null before any
        /// point is picked.
        /// </summary>
        public Vector3 RefPoint {
            get {
                if (this.Points.Count > 0) {
                    return this.Points[0];
                } else {
                    return null;
                }
            }
        }
    }
}
