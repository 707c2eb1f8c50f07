using System;
using Infragistics.Win.UltraWinTree;
using System.Collections;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Hatchures;
using Torvolio.CySolid;
using Torvolio.CyCatalog;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;


using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Quantities;

namespace Torvolio.CaltaRa.Elements
{
	[Serializable]
	[ClassVersionAttribute(3)]
	public partial class BaseWall : AECElement
		, IAnchorPointsProvider
		, IMeasureIntersectionLinesProvider
		, IVolumeProvider
		, IAreaProvider
		, IChooseTargetOptionsProvider
		, ICustomTaskProvider
		, IReshapeable
		, ISnapable
	{
		protected WallSideNumInput wallSideNumInput; 
		protected bool isInterim;
		protected bool intersectWithInserted;
		protected double lowerLevel;
		protected double upperLevel;
		protected Line3 centerLine;
		protected Vector3 direction;
		protected Poly2 topViewEdges;		
		protected Poly2 topViewEdgesIntersected;
		public ArrayList intersectedWalls;
		protected Poly2 innerPoly;
		public bool keepInnerPolyBeginning;
		public bool keepInnerPolyEnd;
		public bool intersectionHandled;
		public bool intersectionHandledBeginning;
		public bool intersectionHandledEnd;
		public bool isClipped;
		private bool topViewEdgesChanged;
		private int attrUpdateCounter;
		protected WallSideArray wallSides;		 
		protected WallFaceLocation layoutLocation;
		private bool shouldRebuildExtremitySoildsLater=false;
		private const double shouldRebuildExtremitySoildsDelay=2d;
		private const int wallEdgeCount=4;
		private bool shouldRebuildExtremitySoildsExtension=false;
		private ArrayList lastEndPoints;
		private readonly SegmentMatIDs segmentMatIDs;
		private Solid cachedSolid;
		private WallSegment wallSegment;
		private bool isSegmented;
		private BaseWall beginningWall;
		private BaseWall endingWall;
		private Guid beginningWallGuid;
		private Guid endingWallGuid;
		private bool showInterimOutline;
		private int rebuildCounter;
		private bool isRebuilding;
		private BaseLayoutProperties layoutProperties;
		private double[] prevLineSpacings;
		// the inner material ids of the wall (serialized as InnerMatIDs)
		private ArrayList bpe;
		// the hull solid of the wall (ConstructVisuSolid)
		private Solid bpi;
		// the segment picked on a wall side (the only selectable one while set)
		private WallSegment bpk;
		// whether the geometry changed, whether the top view edges are shown, whether the wall is disposed
		private bool bpl;
		private bool bpq;
		private bool bps;
		// the corner of the top view outline the anchor points start at
		private int bpr;
		// the side buttons of the selected wall: whether they are shown and which side (0 left, 1 right) is active
		private bool bpx;
		private int bpb;
		// the line and fill properties of the top view helpers
		private LineProperties bpt = new LineProperties();
		private FillProperties bpu = new FillProperties();
		// read from a file written as a member of an object group; pending updates
		private bool bpv;
		private bool bpw;
		// whether a property change forces the joins to be updated
		private bool forceJoinUpdate;
		// the transparencies of the layers before the wall was made transparent
		private double[] origTransparency;
		// the side the wall bears on, stepped by the bearing side button (0..3)
		private int selectedBearingSide;
		// the line of the section through the wall
		private Line3 wallSectionLine;

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// Reset before the early returns, so a wall that draws nothing still ends up with
			// measuring switched off.
			MeasureActive=false;
			// A zero-length wall draws nothing in any view, so the later outline code never sees
			// degenerate edges.
			if(Util.NearZero(Length))
				return;
			if(IsInvisibleByMutator())
				return;

			if(viewMan is ViewManTopView)
			{
				// Switched-off dormer walls are hidden only in the top view. The section view
				// below still draws them.
				if(Parent is BaseDormer)
				{
					BaseDormer dormer=(BaseDormer) Parent;
					// The front wall is matched by guid against ShowFrontWall. The left and right
					// walls are both matched against ShowSideWalls.
					if(dormer.DormerProperties.SecFront.WallInfo.WallGuid==ObjectGuid && !dormer.DormerProperties.ShowFrontWall)
						return;
					else if(dormer.DormerProperties.SecLeft.WallInfo.WallGuid==ObjectGuid && !dormer.DormerProperties.ShowSideWalls)
						return;
					else if(dormer.DormerProperties.SecRight.WallInfo.WallGuid==ObjectGuid && !dormer.DormerProperties.ShowSideWalls)
						return;
				}
			}

				// daten des topviewEdges kappen falls WallAxis in einem von Mutator beschnittenen Bereich liegt
			ChangeButtons.Clear();
			// ChangeButtons was cleared just above, so buttons from an earlier pass do not survive
			// into this one.
			if(viewMan is ViewManTopView)
			{
				// Computed once here, but only the finished-wall branch uses it. The erase
				// polygons are inserted before the edges they clip.
				Poly2List mutatorErasePolies=GetInnerOpeningOverLaps();
				// The centre line is checked on its own, separately from Length, so a collapsed
				// axis adds no zero-length, measurable segment.
				if(!Util.NearZero(centerLine.p1.GetDistanceTo(centerLine.p2)))
					viewMan.InsertLineSegment(this, centerLine.p1, centerLine.p2, LineProperties.Empty, V2DObjectBehaviorFlags.Measureable);
				if(showInterimOutline)
				{
					// Draws the closed loop 0-1-2-3-0, so topViewEdges must hold at least four
					// points while the outline is interim.
					viewMan.InsertLineSegment(this, new Vector3(topViewEdges[0]), new Vector3(topViewEdges[1]), bpt, V2DObjectBehaviorFlags.FOREGROUND | V2DObjectBehaviorFlags.FIXED_LINETYPE | V2DObjectBehaviorFlags.FIXED_LINEWIDTH);
					viewMan.InsertLineSegment(this, new Vector3(topViewEdges[1]), new Vector3(topViewEdges[2]), bpt, V2DObjectBehaviorFlags.FOREGROUND | V2DObjectBehaviorFlags.FIXED_LINETYPE | V2DObjectBehaviorFlags.FIXED_LINEWIDTH);
					viewMan.InsertLineSegment(this, new Vector3(topViewEdges[2]), new Vector3(topViewEdges[3]), bpt, V2DObjectBehaviorFlags.FOREGROUND | V2DObjectBehaviorFlags.FIXED_LINETYPE | V2DObjectBehaviorFlags.FIXED_LINEWIDTH);
					viewMan.InsertLineSegment(this, new Vector3(topViewEdges[3]), new Vector3(topViewEdges[0]), bpt, V2DObjectBehaviorFlags.FOREGROUND | V2DObjectBehaviorFlags.FIXED_LINETYPE | V2DObjectBehaviorFlags.FIXED_LINEWIDTH);
            
					// wenigstens ersten Punkt Anker fuer Dachanschweifung vor allen WandBorder-Linien zeichen
					if(HasFixedIntersection())
					{
						// The markers are as wide as the wall. For example, a thickness of 0.3
						// gives offsets of -0.15 and +0.15 from the centre line.
						double thicknessHalf=0.5*Thickness;
						if(beginningWall!=null)
						{
							// The start marker runs from p1 to the point made with 0.4, and the
							// end marker from the point made with 0.6 to p2. The markers are drawn
							// only on ends that have a joined wall.
							Line3 line=new Line3(centerLine.p1, centerLine.CreateCollinearPointEx(0.4));
                            Line3 lineEx = line.CreateParallel(-thicknessHalf);
                            Line3 line2 = line.CreateParallel(thicknessHalf);
                            // The corners go along one offset line and back along the other, in
                            // reverse. This keeps the quadrilateral from crossing itself.
                            Poly2 poly = new Poly2(4, true);
							poly.AddPoint(new Vector2(lineEx.p1.x, lineEx.p1.y));
							poly.AddPoint(new Vector2(lineEx.p2.x, lineEx.p2.y));
							poly.AddPoint(new Vector2(line2.p2.x, line2.p2.y));
							poly.AddPoint(new Vector2(line2.p1.x, line2.p1.y));
							// The markers go in the background so that the foreground outline
							// lines stay on top of them.
							viewMan.InsertPoly2(this, poly, bpt, bpu, V2DObjectBehaviorFlags.None);
						}
						if(endingWall!=null)
						{
							Line3 line=new Line3(centerLine.CreateCollinearPointEx(0.6), centerLine.p2);
							Line3 lineEx=line.CreateParallel(-thicknessHalf);
							Line3 line2=line.CreateParallel(thicknessHalf);
							Poly2 poly=new Poly2(4, true);
							poly.AddPoint(new Vector2(lineEx.p1.x, lineEx.p1.y));
							poly.AddPoint(new Vector2(lineEx.p2.x, lineEx.p2.y));
							poly.AddPoint(new Vector2(line2.p2.x, line2.p2.y));
							poly.AddPoint(new Vector2(line2.p1.x, line2.p1.y));
							viewMan.InsertPoly2(this, poly, bpt, bpu, V2DObjectBehaviorFlags.None);
						}
					}
				}
				else
				{
					ShowLayout(viewMan, mutatorErasePolies);
					DrawWallSides(viewMan, mutatorErasePolies);
				}
				// Handles are added only for a selected wall.
				if(IsSelected)
					InsertMeasureButtons(viewMan);
				DrawMiddleWallSegment(viewMan);
			}
			if(viewMan is ViewManSection)
			{
				// The section view needs solids, so an empty solid list is rebuilt first. Without
				// this, the section would show nothing.
				if(Solids==null || Solids.Count==0)
					Rebuild(false, false); // Treppenhandle bugix
                InsertSolid2DRep(viewMan, LineProperties.Default, HatchFillProperties.Empty);
			}
		}
	}
}
