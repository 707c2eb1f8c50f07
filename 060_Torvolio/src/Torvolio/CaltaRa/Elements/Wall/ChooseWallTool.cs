using System.Windows.Forms;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Drawing;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;

namespace Torvolio.CaltaRa.Elements.Wall
{
    /// <summary>
    /// A tool to choose a wall for some purpose, e. g. to insert an element into it
    /// or to assign a material to it.
    /// </summary>
    public class ChooseWallTool : ToolChooseObject
    {
        /// <summary>
        /// Hover and choice state. currentSegment is looked up only in WallSide mode, so in Wall
        /// mode it keeps whatever value it already had.
        /// </summary>
        private BaseWall currentWall;
        private WallSegment currentSegment;
        private WallSide currentSide;
        protected ChooseType type;

        public enum ChooseType
        {
            Wall,
            WallSide,
            WALL,
            AllTypes,
            Both,
        }


        #region constructor and dispose ------------------------------------------
        public ChooseWallTool(Document doc, BFoil foil, string undoText)
            : this(doc, foil, undoText, ChooseType.WallSide)
        {
        }
        /// <summary>
        /// Tool to make the user chose a wall.
        /// </summary>
        /// <param name="doc">The document containing the wall.</param>
        /// <param name="undoText">The name of the operation which is show in the undo menu.</param>
        public ChooseWallTool(Document doc, BFoil foil, string undoText, ChooseType type)
            : base(doc, foil, undoText)
        {
            this.type = type;

            // Detection is limited to BaseWall, so currentObject below is either a wall or null.
            detectionArgs.IncludeTypes.Add(typeof(BaseWall));

            currentSegment = null;
            currentWall = null;
        }
        #endregion


        #region properties  ------------------------------------------------------
        ///<summary>The wall the user has chosen or is currently hovering over.</summary>
        public BaseWall CurrentWall {
            get { return currentWall; }
            set { currentWall = value; }
        }

        ///<summary>The wall segment the user has chosen or is currently hovering over.</summary>
        public WallSegment CurrentSegment {
            get { return currentSegment; }
        }

        ///<summary>The side of a wall chosen or hovered over with the mouse.</summary>
        public WallSide Side {
            get {
                if(currentSegment != null) {
                    return currentSegment.WallSide;
                } else {
                    return currentSide;
                }
            }
            set {
                currentSide = value;
            }
        }

        #endregion


        #region overrides  -------------------------------------------------------
        /// <summary>
        /// When no wall is under the cursor, only currentWall is cleared. In WallSide mode the
        /// segment is searched again even if the wall has not changed, because the cursor may have
        /// moved to another side of the same wall.
        /// </summary>
        protected override void OnCurrentObjectChanged()
        {
            base.OnCurrentObjectChanged();

            // set the current wall or null
            BaseWall wall = currentObject as BaseWall;
            if(wall == null) {
                currentWall = null;
                return;
            } else if(wall != currentWall) {
                if(type == ChooseType.WallSide) {
                    // wall (side) has changed
                    currentWall = wall;

                    // check current segment under the cursor
                    WallSegment segment = CheckCurrentSegments();
                    if(segment != currentSegment) {
                        currentSegment = segment;
                    }
                } else {
                    currentWall = wall;
                }
            } else if(type == ChooseType.WallSide) {
                WallSegment segment = CheckCurrentSegments();
                if(segment != currentSegment) {
                    currentSegment = segment;
                }
            }
        }

        /// <summary>
        /// Finds the segment under the cursor. A segment that contains the point wins first.
        /// Otherwise the nearest of the four top-view edges picks a side, and that side's first
        /// segment with a perpendicular foot for the point is returned. Returns null without a wall
        /// or without a match.
        /// </summary>
        private WallSegment CheckCurrentSegments()
        {
            if(currentWall == null) return null;

            Vector2 point = new Vector2(currentPoint);

            // check wall segments for current point
            foreach(WallSide ws in currentWall.WallSides) {
                foreach(WallSegment s in ws.Segments) {
                    if(point.OnLineSegment(s.p1, s.p2))
                        return s;
                }
            }

            // check wall sides for current point (far off the cavity borders)
            double d1 = (new Line2(currentWall.TopViewEdgesIntersected[0], currentWall.TopViewEdgesIntersected[1])).GetDistanceTo(point);
            double d2 = (new Line2(currentWall.TopViewEdgesIntersected[1], currentWall.TopViewEdgesIntersected[2])).GetDistanceTo(point);
            double d3 = (new Line2(currentWall.TopViewEdgesIntersected[2], currentWall.TopViewEdgesIntersected[3])).GetDistanceTo(point);
            double d4 = (new Line2(currentWall.TopViewEdgesIntersected[3], currentWall.TopViewEdgesIntersected[0])).GetDistanceTo(point);
            double dist;
            int widx;
            // Comparisons are strict. On a tie d1 == d2 side 1 is taken; later ties keep the
            // earlier side. For example, d = 0.5, 0.5, 0.5, 0.5 gives widx 1.
            if(d1 < d2) {
                dist = d1;
                widx = 0;
            } else {
                dist = d2;
                widx = 1;
            }
            if(d3 < dist) {
                dist = d3;
                widx = 2;
            }
            if(d4 < dist) {
                // Last comparison, so dist is no longer needed.
                widx = 3;
            }
            foreach(WallSegment s in currentWall.WallSides[widx].Segments) {
                if(s.PerpendicularPoint(point) != null)
                    return s;
            }
            return null;
        }


        /// <summary>
        /// Create black lines for user feedback in 2D/3D view (marks the chosen 
        /// wall or wallside).
        /// </summary>
        /// <param name="viewMap"></param>
        protected override void CreateCursorLines3D(IViewMapGeo viewMap)
        {
			// Only the 2D plan view is handled. Other views return before the clear and keep their
			// existing cursor lines.
			if(!(viewMap is ViewMap2D)) return;
			if(!(viewMap.ViewMan is ViewMan2D)) return;
			cursor.Lines3DClear();

			// Lines are cleared before this check so that moving off a wall removes the old
			// highlight.
			if(currentWall == null)
				return;
			switch(type) {
				case ChooseType.Wall:
					HighlightWall();
					break;
				case ChooseType.WallSide:
					if(currentSegment == null)
						return;    // no side under cursor

					HighlightWallSide();
					break;
			}
        }

        /// <summary>
        /// Draws the wall as a box: the footprint at the origin z and again at z = Height, plus the
        /// four vertical corner edges.
        /// </summary>
        private void HighlightWall()
        {
            // highlight inner edges
            Poly3 innerEdgesPoly = new Poly3(currentWall.TopViewEdgesIntersected,
                currentWall.Transformation.Matrix.Origin.z);
            // Repeating the first corner closes the outline: four corners give five points and
            // four segments.
            innerEdgesPoly.Points.Add(innerEdgesPoly.Points[0]);
            Cursor.Lines3DAddPoly(innerEdgesPoly);

            // highlight outer edges
            Poly3 outerEdgesPoly = new Poly3(currentWall.TopViewEdgesIntersected,
                currentWall.Height);
            outerEdgesPoly.Points.Add(outerEdgesPoly.Points[0]);
            Cursor.Lines3DAddPoly(outerEdgesPoly);

            // highlight corner edges
            for(int i = 0; i < 4; ++i) {
                Line3 l = new Line3(
                    new Vector3(currentWall.TopViewEdgesIntersected[i], 
                        currentWall.Transformation.Matrix.Origin.z),
                    new Vector3(currentWall.TopViewEdgesIntersected[i],
                        currentWall.Height));
                Cursor.Lines3DAddLine(l);
            }
        }

        private void HighlightWallSide()
        {
            // The side location doubles as a corner index: side i spans corners i and i+1.
            // Location 3 therefore spans corners 3 and 0.
            int edgeStart = (int)(currentSegment.WallSide.Location);
            int edgeEnd = edgeStart + 1;
            if(edgeEnd >= 4) edgeEnd = 0;


            // highlight base
            Line3 l1 = new Line3(
                new Vector3(currentWall.TopViewEdgesIntersected[edgeStart], 
                    currentWall.Transformation.Matrix.Origin.z),
                new Vector3(currentWall.TopViewEdgesIntersected[edgeEnd], 
                    currentWall.Transformation.Matrix.Origin.z));
            Cursor.Lines3DAddLine(l1);

           
            // highlight right edge
            Line3 l2 = new Line3(
                new Vector3(currentWall.TopViewEdgesIntersected[edgeEnd], 
                    currentWall.Transformation.Matrix.Origin.z),
                new Vector3(currentWall.TopViewEdgesIntersected[edgeEnd],
                    currentWall.Height));
            Cursor.Lines3DAddLine(l2);

            // highlight top edge
            Line3 l3 = new Line3(
                new Vector3(currentWall.TopViewEdgesIntersected[edgeEnd], 
                    currentWall.Height),
                new Vector3(currentWall.TopViewEdgesIntersected[edgeStart],
                    currentWall.Height));
            Cursor.Lines3DAddLine(l3);

            // highlight left edge
            Line3 l4 = new Line3(
                new Vector3(currentWall.TopViewEdgesIntersected[edgeStart],
                    currentWall.Height),
                new Vector3(currentWall.TopViewEdgesIntersected[edgeStart],
                    currentWall.Transformation.Matrix.Origin.z));
            Cursor.Lines3DAddLine(l4);
        }
        #endregion
    }
}
