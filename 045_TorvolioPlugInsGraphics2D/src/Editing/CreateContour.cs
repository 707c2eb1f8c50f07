/*
 * Builds one filled polygon from a chain of arcs, lines and polylines whose end points touch, and
 * provides the preview cursors for trimming and splitting lines. The tool starts from a source
 * object. It collects every other supported object on the same foil and grows a chain outward from
 * both ends of the source, matching end points in the 2D view's coordinates. Once the chain is
 * complete, one undo entry removes the source and all connected objects, and a second undo entry
 * inserts a polygon made from their points. The three cursor classes hold lists of segments that
 * their owner fills. Their Draw methods paint those lists in green (to add) or red (to delete)
 * over the base drawing.
 */
using System;
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

#region Cursors
namespace Torvolio.PlugIns.Graphics2D.Editing
{
    /// <summary>
    /// Line removing cursor. Removes a selected part from a line.
    /// </summary>
    public class CursorTrimLines : Cursor
    {
        /// <summary>
        /// Segments drawn green by Draw. The list instance lives as long as the cursor; callers
        /// fill and clear it through SegmentsToAdd.
        /// </summary>
        private readonly Line2List linesToAdd = new Line2List(1);
        /// <summary>
        /// Segments drawn red by Draw after the green ones, so a segment in both lists shows red.
        /// Callers fill it through SegmentsToDel.
        /// </summary>
        private readonly Line2List linesToDel = new Line2List(1);

        /// <summary>
        /// While null, Draw paints neither the clip line nor either segment list. Only p1 and the
        /// direction towards p2 are used; the drawn line runs far past both ends.
        /// </summary>
        private Line2 clipLine = null;

        /// <summary>
        /// Creates a new CursorTrimLines.
        /// </summary>
        /// <param name="tool">The Tool this cursor belongs to.</param>
        public CursorTrimLines(Tool tool)
            : base(tool)
        {

        }

        /// <summary>
        /// Handles a Mouse Move Event for a given ViewMan (Point in ViewMan-C).
        /// </summary>
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw(graphics, viewMap, point);

            // Draw the line to clip at if defined.
            if (clipLine != null && viewMap == tool.CurrentViewMap)
            {
                // A client rectangle is needed to size the line. Without a 2D view form the method
                // returns after the base drawing and also skips the segment lists.
                ViewMap2D viewMap2D = viewMap as ViewMap2D;
                if (viewMap2D == null || viewMap2D.ViewForm == null) return;

                Rectangle clientRect = viewMap2D.ViewForm.ClientRectangle;
                Vector2 vTL = viewMap2D.DCtoViewManC(new Point(clientRect.Left, clientRect.Top));
                Vector2 vBR = viewMap2D.DCtoViewManC(new Point(clientRect.Right, clientRect.Bottom));
                // maxLength is the diagonal of the visible area in view coordinates. Stepping that
                // far from p1 in both directions always reaches beyond the visible edges while p1
                // is on screen. For example, an area spanning 30 by 40 units gives 50.
                double maxLength = vTL.GetDistanceTo(vBR);

                Vector2 p1 = new Vector2(clipLine.p1);
                Vector2 dir = new Vector2(clipLine.p2).SubtractNormalized(p1);
                Vector2 p2 = p1.AddedToPoint(maxLength, dir);
                Vector2 p3 = p1.AddedToPoint(maxLength, dir.Inverted());

                Point p1DC = viewMap2D.ViewManCtoDC(p2);
                Point p2DC = viewMap2D.ViewManCtoDC(p3);

                // The line is XOR-drawn in red at width 1, so drawing the same line again restores
                // the pixels beneath it.
                using (GdiXorDrawing drawer = new GdiXorDrawing(graphics, 1, GdiXorDrawing.RGB(255, 0, 0)))
                {
                    drawer.DrawLine(p1DC, p2DC);
                }

                // lineWidth and lineColor are inherited drawing state, so they are set again
                // before each list. That makes additions green and deletions red.
                if (linesToAdd.Count > 0)
                {
                    lineWidth = 2;
                    lineColor = Color.Green;
                    DrawViewManLines2D(graphics, viewMap, Vector3.zeroVector, linesToAdd);
                }
                if (linesToDel.Count > 0)
                {
                    lineWidth = 2;
                    lineColor = Color.Red;
                    DrawViewManLines2D(graphics, viewMap, Vector3.zeroVector, linesToDel);
                }
            }
        }

        /// <summary>
        /// The 2D Line segments to clip a line at.
        /// </summary>
        public Line2 ClipLine
        {
            get { return clipLine; }
            // Setting the value only stores it. The new clip line appears on the next call to
            // Draw.
            set { clipLine = value; }
        }
        /// <summary>
        /// The segments to add.
        /// </summary>
        public Line2List SegmentsToAdd
        {
            get { return linesToAdd; }
        }
        /// <summary>
        /// The segments to remove.
        /// </summary>
        public Line2List SegmentsToDel
        {
            get { return linesToDel; }
        }
    }
    /// <summary>
    /// Contour splitting cursor. Splits a selected part of a contour.
    /// </summary>
    public class CursorSplitLines : Cursor
    {
        /// <summary>
        /// Segments already marked for removal, drawn red. The list survives between calls to Draw.
        /// </summary>
        private readonly Line2List segmentsToDel = new Line2List(1);
        /// <summary>
        /// The segment under the mouse. Draw shows it alongside segmentsToDel without keeping it in
        /// that list.
        /// </summary>
        private Line2 currSegment = null;

        /// <summary>
        /// Creates a new CursorSplitLines.
        /// </summary>
        /// <param name="tool">The Tool this cursor belongs to.</param>
        public CursorSplitLines(Tool tool)
            : base(tool)
        {

        }

        /// <summary>
        /// Handles a Mouse Move Event for a given ViewMan (Point in ViewMan-C).
        /// </summary>
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw(graphics, viewMap, point);

            // Draws only in the view map where the tool started, whereas the other two cursors
            // draw in the current view map.
            if (viewMap == tool.StartViewMap)
            {
                if (segmentsToDel.Count > 0 || currSegment != null)
                {
                    lineWidth = 2;
                    lineColor = Color.Red;

                    // The current segment is added only for the single drawing call and is removed
                    // right afterwards. This lets both be drawn in one pass while the list keeps
                    // only the segments that were committed.
                    if (currSegment != null) segmentsToDel.Add(currSegment);
                    DrawViewManLines2D(graphics, viewMap, Vector3.zeroVector, segmentsToDel);
                    if (currSegment != null) segmentsToDel.Remove(currSegment);
                }
            }
        }

        /// <summary>
        /// The 2D Line segment being under the cursor while in split mode.
        /// </summary>
        public Line2 CurrentSegment
        {
            get { return currSegment; }
            set { currSegment = value; }
        }
        /// <summary>
        /// The Line segment to remove.
        /// </summary>
        public Line2List SegmentsToDel
        {
            get { return segmentsToDel; }
        }
    }
    /// <summary>
    /// Line removing cursor. Removes the overlapping of two lines.
    /// </summary>
    public class CursorTrimTwoLines : Cursor
    {
        /// <summary>
        /// Green preview segments; callers fill the list through SegmentsToAdd.
        /// </summary>
        private readonly Line2List segmentsToAdd = new Line2List(1);
        /// <summary>
        /// Red preview segments, drawn after the green ones so that red wins where segments
        /// overlap.
        /// </summary>
        private readonly Line2List segmentsToDel = new Line2List(1);

        /// <summary>
        /// Creates a new CursorTrimTwoLines.
        /// </summary>
        /// <param name="tool">The Tool this cursor belongs to.</param>
        public CursorTrimTwoLines(Tool tool)
            : base(tool)
        {

        }

        /// <summary>
        /// Handles a Mouse Move Event for a given ViewMan (Point in ViewMan-C).
        /// </summary>
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw(graphics, viewMap, point);

            // Only the current view map shows the preview, so other views keep just the base
            // drawing.
            if (viewMap == tool.CurrentViewMap)
            {
                if (segmentsToAdd.Count > 0)
                {
                    lineWidth = 2;
                    lineColor = Color.Green;
                    DrawViewManLines2D(graphics, viewMap, Vector3.zeroVector, segmentsToAdd);
                }
                if (segmentsToDel.Count > 0)
                {
                    lineWidth = 2;
                    lineColor = Color.Red;
                    DrawViewManLines2D(graphics, viewMap, Vector3.zeroVector, segmentsToDel);
                }
            }
        }

        /// <summary>
        /// The segments to add.
        /// </summary>
        public Line2List SegmentsToAdd
        {
            get { return segmentsToAdd; }
        }
        /// <summary>
        /// The segments to remove.
        /// </summary>
        public Line2List SegmentsToDel
        {
            get { return segmentsToDel; }
        }
    }
}
#endregion

#region Tool
namespace Torvolio.PlugIns.Graphics2D.Editing
{
    /// <summary>
    /// A tool to create a contour.
    /// Note:	The source object defines which kind of type is to be created at the end.
    /// </summary>
	public class ToolCreateContour : Tool
	{
        #region Overrides
        /// <summary>
        /// Creates a new tool.
        /// </summary>
        public ToolCreateContour(Document doc, BFoil foil, BaseObject sourceObject)
            : base(doc, foil, null, null, ExclusiveMode.SingleShot)
        {
			// Only perform this tool within a 2D-view.
			restrictToStartViewMap=true;
            // The start view map must be driven by a 2D view manager; otherwise construction fails
            // with BaseNotSupportedException.
            viewMan2D = startViewMap.ViewMan as ViewMan2D;
            if (viewMan2D == null)
                { throw new BaseNotSupportedException("The contour tool only supports 2D-views."); }
            // With a null source the tool waits for OnDataReceived to supply one. A non-null
            // source of an unsupported type makes the constructor throw.
            if (sourceObject != null)
            {
                srcObject = sourceObject;
                LocalCheckCtor();
            }
  		}
        /// <summary>
		/// This method is called on tool activation.
		/// </summary>
		public override void OnActivate()
		{
            base.OnActivate();
            // Activation rebinds the tool to whichever view map is active at that moment,
            // replacing the one used at construction. viewMan2D is recomputed here without the 2D
            // check the constructor makes.
            startViewMap = Application.ActiveViewMap;
            currentViewMap = startViewMap;
			viewMan2D = startViewMap.ViewMan as ViewMan2D;
		}
		/// <summary>
		/// This method is called when data is received from another tool.
		/// </summary>
        public override void OnDataReceived(Result result)
		{
			// The source is taken from the inherited resultingObject. If that is not a BaseObject,
			// the current source stays. An unsupported type throws before the base handler runs.
			BaseObject bObject = resultingObject as BaseObject;
			if (bObject != null)
			{
				srcObject = bObject;
				LocalCheckCtor();
			}
			base.OnDataReceived (result);
		}
        /// <summary>
		/// Transfers the object owned by this tool to the document.
		/// </summary>
		public override Result TransferObject()
		{
			// With a source set, OK is returned whether or not a contour was created, because
			// creation reports failure only through a message box.
			if (srcObject != null)
			{
                LocalCreateCompleteContour();
                return Result.OK;
			}
			else return base.TransferObject ();
		}
		#endregion

		#region Methods
        /// <summary>
		/// Checks whether a supported object type has been set in the properties.
		/// </summary>
		private void LocalCheckCtor()
		{
            // The comparison is by exact type, so subclasses of the supported types are rejected
            // and cause the exception.
            System.Type tObject = srcObject.GetType();
			bool supported = false;
            foreach (Type t in SupportedObjectTypes)
                if (tObject == t) { supported = true; break; }
            if (!supported) throw new BaseNotSupportedException("Selected object is not supported by the parallel copy tool.");
		}
		/// <summary>
		/// Calculates the points of the complete contour.
		/// </summary>
        private Poly3 LocalCalcContourPoints(BaseObjectCollList segments)
        {
            // Returns null unless the tool's foil is the source's own foil, so chaining only ever
            // considers objects on that foil.
            if (srcObject == null || srcObject.Foil == null) return null;
            if (foil == null || foil != srcObject.Foil) return null;

            ObjectDetectionArgs filter = new ObjectDetectionArgs();
            // The same type list that LocalCheckCtor validates against also selects the candidate
            // objects.
            foreach (Type t in SupportedObjectTypes) filter.IncludeTypes.Add(t);

            BaseObjectCollList rawPath = new BaseObjectCollList();
            foreach (BaseObject obj in foil.BaseObjectList)
            {
                BaseObject baseObject = obj as BaseObject;
                if (filter.Matches(baseObject))
                {
                    // The source is left out so it can never be matched against its own end
                    // points.
                    if (srcObject != baseObject) rawPath.Add(baseObject);
                }
            }
            if (rawPath.Count == 0) return null;

            // All end-point matching and point collection happen in this view's coordinates; the
            // result is converted back to world coordinates at the end.
            ViewMan2D vM2D = currentViewMap.ViewMan as ViewMan2D;
            if (vM2D == null) return null;

            Vector3 firstPoint = null;
            Vector3 lastPoint = null;
            // Each of the three casts may set the end points. A source matching none of them
            // leaves both null, and the method returns null.
            BaseArc sourceArc = srcObject as BaseArc;
            if (sourceArc != null)
            {
                firstPoint = vM2D.WCtoViewManC(sourceArc.StartPoint);
                lastPoint = vM2D.WCtoViewManC(sourceArc.EndPoint);
            }
            BaseLine sourceLine = srcObject as BaseLine;
            if (sourceLine != null)
            {
                firstPoint = vM2D.WCtoViewManC(sourceLine.StartPoint);
                lastPoint = vM2D.WCtoViewManC(sourceLine.EndPoint);
            }
            BasePoly sourcePoly = srcObject as BasePoly;
            if (sourcePoly != null)
            {
                firstPoint = vM2D.WCtoViewManC(sourcePoly.Polygon.FirstPoint);
                lastPoint = vM2D.WCtoViewManC(sourcePoly.Polygon.LastPoint);
            }
            if (firstPoint == null || lastPoint == null) return null;

            // These copies keep each end's value before a step. Because LocalFindConnectedObject
            // replaces firstPoint and lastPoint with new references, comparing against the copies
            // shows which end moved. The copies are then updated in place.
            Vector3 firstPointFixed = new Vector3(firstPoint);
            Vector3 lastPointFixed = new Vector3(lastPoint);
            Poly3 retPoly = null;
            // Each successful pass appends one object to segments and removes it from rawPath, so
            // the loop runs at most as many times as there were candidates.
            while (LocalFindConnectedObject(ref firstPoint, ref lastPoint, rawPath, segments, vM2D))
            {
                // Lazy initialization of return polygon.
                if (retPoly == null)
                {
                    // The polygon is created only after the first connection, so a source with no
                    // neighbours yields null. It starts with the source's own points in their
                    // stored direction.
                    retPoly = new Poly3(8, false);
                    BaseArc srcArc = srcObject as BaseArc;
                    if (srcArc != null)
                    {
                        Poly3 srcPoly = vM2D.WCtoViewManC(srcArc.Arc.Discretize(false, srcArc.Props2D.NumSegments));
                        retPoly.Points.AddRange(srcPoly.Points);
                    }

                    BaseLine srcLine = srcObject as BaseLine;
                    if (srcLine != null)
                    {
                        retPoly.Points.Add(vM2D.WCtoViewManC(srcLine.StartPoint));
                        retPoly.Points.Add(vM2D.WCtoViewManC(srcLine.EndPoint));
                    }

                    BasePoly srcPoly2 = srcObject as BasePoly;
                    if (srcPoly2 != null)
                    {
                        Poly3 srcPoly = vM2D.WCtoViewManC(srcPoly2.Polygon);
                        retPoly.Points.AddRange(srcPoly.Points);
                    }
                }
                // This is the object just appended by LocalFindConnectedObject.
                BaseObject bObj = segments[segments.Count - 1] as BaseObject;
                if (bObj == null) break;

                // The first end moved, so the new object hangs off the front of the chain and its
                // points are prepended.
                if (!firstPoint.NearEqual(firstPointFixed))
                {
                    BaseArc segArc = bObj as BaseArc;
                    if (segArc != null)
                    {
                        Poly3 segPoly = vM2D.WCtoViewManC(segArc.Arc.Discretize(false, segArc.Props2D.NumSegments));
                        // The points are oriented to run from the joint to the new free end.
                        // Inserting points 1..n-1 one by one at index 0 reverses them, so the
                        // polygon then begins at the free end. Point 0, the joint, is skipped
                        // because the polygon already has it. Example: J, A, B with B free inserts
                        // A, then B, giving B, A, J, and so on.
                        if (segPoly.FirstPoint.NearEqual(firstPoint)) segPoly.Points.Reverse();

                        for (int i = 1; i < segPoly.Points.Count; i++)
                            retPoly.Points.Insert(0, segPoly.Points[i]);
                    }

                    BaseLine segLine = bObj as BaseLine;
                    if (segLine != null)
                    {
                        Line3 segLine2 = vM2D.WCtoViewManC(new Line3(segLine.StartPoint, segLine.EndPoint));
                        // After the swap p1 is the free end. Only p1 is prepended, since p2 is the
                        // joint already in the polygon.
                        if (segLine2.p2.NearEqual(firstPoint)) segLine2.SwapPoints();

                        retPoly.Points.Insert(0, segLine2.p1);
                    }

                    BasePoly segPoly2 = bObj as BasePoly;
                    if (segPoly2 != null)
                    {
                        Poly3 segPoly = vM2D.WCtoViewManC(segPoly2.Polygon);
                        if (segPoly.FirstPoint.NearEqual(firstPoint)) segPoly.Points.Reverse();

                        for (int i = 1; i < segPoly.Points.Count; i++)
                            retPoly.Points.Insert(0, segPoly.Points[i]);
                    }

                    // Records the front end that was just extended so the next pass can compare
                    // against it.
                    firstPointFixed.CopyValuesFrom(firstPoint);
                }
                else if (!lastPoint.NearEqual(lastPointFixed))
                {
                    BaseArc segArc = bObj as BaseArc;
                    if (segArc != null)
                    {
                        Poly3 segPoly = vM2D.WCtoViewManC(segArc.Arc.Discretize(false, segArc.Props2D.NumSegments));
                        if (segPoly.FirstPoint.NearEqual(lastPoint)) segPoly.Points.Reverse();

                        for (int i = 1; i < segPoly.Points.Count; i++)
                            retPoly.Points.Add(segPoly.Points[i]);
                    }

                    BaseLine segLine = bObj as BaseLine;
                    if (segLine != null)
                    {
                        Line3 segLine2 = vM2D.WCtoViewManC(new Line3(segLine.StartPoint, segLine.EndPoint));
                        // After the swap p2 is the free end, and only p2 is appended.
                        if (segLine2.p1.NearEqual(lastPoint)) segLine2.SwapPoints();

                        retPoly.Points.Add(segLine2.p2);
                    }

                    BasePoly segPoly2 = bObj as BasePoly;
                    if (segPoly2 != null)
                    {
                        Poly3 segPoly = vM2D.WCtoViewManC(segPoly2.Polygon);
                        if (segPoly.FirstPoint.NearEqual(lastPoint)) segPoly.Points.Reverse();

                        for (int i = 1; i < segPoly.Points.Count; i++)
                            retPoly.Points.Add(segPoly.Points[i]);
                    }

                    // Records the back end that was just extended.
                    lastPointFixed.CopyValuesFrom(lastPoint);
                }
                else
                {
                    // Neither end differs from its recorded value, so the object is logged and
                    // contributes no points. The loop still continues.
                    Logging.Log(this, "Creating contour failed." + System.Environment.NewLine + retPoly, LoggingType.Warning);
                }
            }

            // Use the polygon's first point as loop test, if available (#10770).
            if (retPoly != null && retPoly.FirstPoint.NearEqual(retPoly.LastPoint))
            {
                retPoly.Points.Remove(retPoly.LastPoint);
                retPoly.Closed = true;
            }

            // Converts the view-coordinate polygon back to world coordinates for insertion.
            return (retPoly == null) ? null : vM2D.ViewManCtoWC(retPoly);
        }
        /// <summary>
        /// Returns the 2D properties to use for the created contour.
        /// </summary>
        private Filled2DProperties CalcProps2D()
        {
            // Arc and polyline sources pass on their own fill properties. A line source falls back
            // to the default properties stored for BasePoly.
            BaseArc sourceArc = srcObject as BaseArc;
            if (sourceArc != null) return sourceArc.Props2D;

            BasePoly sourcePoly = srcObject as BasePoly;
            if (sourcePoly != null) return sourcePoly.Props2D;

            return Application.BaseProps.FindBaseProperties(typeof(BasePoly), 0) as Filled2DProperties;
        }
        /// <summary>
        /// Returns whether a connected object could be found.
        /// </summary>
        private static bool LocalFindConnectedObject(ref Vector3 firstPoint, ref Vector3 lastPoint, BaseObjectCollList src, BaseObjectCollList dst, ViewMan2D vM2D)
        {
            // The count before the search shows whether an object was appended.
            int origCount = dst.Count;
            foreach (IBaseObject iObj in src)
            {
                BaseObject bObj = iObj as BaseObject;
                BaseArc arcObj = bObj as BaseArc;
                if (arcObj != null)
                {
                    Vector3 arcStart = vM2D.WCtoViewManC(arcObj.StartPoint);
                    Vector3 arcEnd = vM2D.WCtoViewManC(arcObj.EndPoint);
                    // All four contacts are computed before either end is replaced, so moving
                    // firstPoint cannot affect the tests against lastPoint.
                    bool connectFirst1 = firstPoint.NearEqual(arcStart);
                    bool connectFirst2 = firstPoint.NearEqual(arcEnd);
                    bool connectLast1 = lastPoint.NearEqual(arcStart);
                    bool connectLast2 = lastPoint.NearEqual(arcEnd);

                    // Each touched end is replaced by the object's opposite end. An object
                    // touching both chain ends, such as the one closing a ring, moves both ends at
                    // once.
                    if (connectFirst1== true) firstPoint = arcEnd;
                    if (connectFirst2== true) firstPoint = arcStart;
                    if (connectLast1== true) lastPoint = arcEnd;
                    if (connectLast2 == true) lastPoint = arcStart;

                    // Objects touching neither end are skipped. The first touching object in list
                    // order is taken and the search stops, so one object is added per call.
                    if (!(connectFirst1 || connectFirst2 || connectLast1 || connectLast2)) continue;

                    dst.Add(arcObj);
                    break;
                }

                BaseLine lineObj = bObj as BaseLine;
                if (lineObj != null)
                {
                    Vector3 lineStart = vM2D.WCtoViewManC(lineObj.StartPoint);
                    Vector3 lineEnd = vM2D.WCtoViewManC(lineObj.EndPoint);
                    bool connectFirst1 = firstPoint.NearEqual(lineStart);
                    bool connectFirst2 = firstPoint.NearEqual(lineEnd);
                    bool connectLast1 = lastPoint.NearEqual(lineStart);
                    bool connectLast2 = lastPoint.NearEqual(lineEnd);

                    if (connectFirst1== true) firstPoint = lineEnd;
                    if (connectFirst2== true) firstPoint = lineStart;
                    if (connectLast1== true) lastPoint = lineEnd;
                    if (connectLast2 == true) lastPoint = lineStart;

                    if (!(connectFirst1 || connectFirst2 || connectLast1 || connectLast2)) continue;

                    dst.Add(lineObj);
                    break;
                }

                BasePoly polyObj = bObj as BasePoly;
                if (polyObj != null)
                {
                    Vector3 polyStart = vM2D.WCtoViewManC(polyObj.Polygon.FirstPoint);
                    Vector3 polyEnd = vM2D.WCtoViewManC(polyObj.Polygon.LastPoint);
                    bool connectFirst1 = firstPoint.NearEqual(polyStart);
                    bool connectFirst2 = firstPoint.NearEqual(polyEnd);
                    bool connectLast1 = lastPoint.NearEqual(polyStart);
                    bool connectLast2 = lastPoint.NearEqual(polyEnd);

                    if (connectFirst1== true) firstPoint = polyEnd;
                    if (connectFirst2== true) firstPoint = polyStart;
                    if (connectLast1== true) lastPoint = polyEnd;
                    if (connectLast2 == true) lastPoint = polyStart;

                    if (!(connectFirst1 || connectFirst2 || connectLast1 || connectLast2)) continue;

                    dst.Add(polyObj);
                    break;
                }
            }

            if (dst.Count > origCount)
            {
                // The appended object is removed from the candidates so later calls cannot reuse
                // it.
                src.Remove(dst[dst.Count - 1]);
                return true;
            }

            return false;
        }
        /// <summary>
		/// Locally creates the complete contour.
		/// </summary>
		internal void LocalCreateCompleteContour()
		{
			// Without a source on a foil there is nothing to build, and the method returns
			// silently.
			if (srcObject == null || srcObject.Foil == null) return;

			// Taking the source's foil ensures that the foil check in LocalCalcContourPoints
			// passes.
			foil=srcObject.Foil;
			BaseObjectCollList collSegments = new BaseObjectCollList(8);
            Poly3 contourGcsPoints = LocalCalcContourPoints(collSegments);
			// At least one connected object is required. Otherwise the user gets a message box and
			// the document is left unchanged.
			if (contourGcsPoints == null || collSegments.Count == 0)
			{
				System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString("msgCreateContourFailed"), ResourceHelper.GetString("strToolCreateContour"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
				return;
			}
			// The source is added to the list only now, so it is deleted together with the
			// connected objects.
			collSegments.Add (srcObject);

            // Supress refreshing (#16401).
            bool refreshed = document.DisableAllViewMans(ViewManEnableToggleFlags.Graphics | ViewManEnableToggleFlags.Command);
			// Only views that this call actually disabled are re-enabled in finally.
			try
			{
                string toolText = ResourceHelper.GetString("strToolCreateContour");
                string stepText = ResourceHelper.GetString("strToolStep");

				// Delete the source objects in an undo entry.
				string createCompleteUndoText = string.Format ("{0} ({1} 1/2)", toolText, stepText);
				// The first undo entry records the removal of every connected object and of the
				// source.
				document.DocUndoManager.OpenEntry (UndoManager.UndoType.UndoRedo, createCompleteUndoText, null, false);
				foreach (IBaseObject iObj in collSegments)
				{
					BaseObject bObj=iObj as BaseObject;
					document.Remove (bObj, Document.UndoMode.Record);
				}
				document.DocUndoManager.CloseEntry ();

				// Insert the contour in an undo entry.
                string createContourUndoText = string.Format("{0} ({1} 2/2)", toolText, stepText);
                // The second entry records the insertion separately, so the removal and the new
                // polygon are two undo steps labeled 1/2 and 2/2.
                document.DocUndoManager.OpenEntry(UndoManager.UndoType.Undo, createContourUndoText, null, false);

				Filled2DProperties props2D = CalcProps2D ();
                // The new polygon inherits view-specificity from the source and uses the fill
                // properties chosen by CalcProps2D.
                BasePoly area = new BasePoly(document, srcObject.IsViewSpecific, contourGcsPoints, props2D);
				// A view-specific source's contour goes exclusively into the current view map;
				// otherwise it goes onto the source's foil.
				if (srcObject.IsViewSpecific) document.InsertExclusively (area, currentViewMap, undoText); 
				else document.Insert (area, foil, undoText);
				document.DocUndoManager.CloseEntry ();

				// Select new Area.
				document.SelectObject (area, true);
			}
			finally
			{
				// Runs even when removal or insertion throws, so disabled views are not left
				// disabled.
				if (refreshed) document.EnableAllViewMans(true);
			}
		}

        /// <summary>
        /// The object types supported as contour segments.
        /// </summary>
        public static System.Type[] SupportedObjectTypes = new System.Type[]
        {
            typeof(BaseArc),
            typeof(BaseLine),
            typeof(BasePoly)
        };
        #endregion

        #region Private Members
		// the source object defines which kind of type is to be created at the end
		private BaseObject srcObject =null;
        /// <summary>
        /// The 2D view manager of the start view map, taken again on each activation.
        /// </summary>
        private ViewMan2D viewMan2D = null;
        #endregion
	}
}
#endregion
