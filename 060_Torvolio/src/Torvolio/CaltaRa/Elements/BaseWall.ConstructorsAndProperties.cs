/*
 * Part of the BaseWall element: how a wall is built, copied and read back from a stream, the
 * properties over its state, and the reactions to view-map buttons and to the end of an update.
 * All four construction paths set the same intersection defaults, material IDs and segment
 * material IDs. The public constructor then places the wall on a story and builds both primal and
 * solid geometry. Button presses either reshape the center line, push a tool, flip an orientation
 * flag or move the whole wall, each through Document so the change is recorded. The private
 * overlap helpers measure how far this wall runs alongside another wall by projecting across the
 * side lines at WallSides[0] and WallSides[2]. FinalizeUpdate runs after an update and cuts large
 * openings that span stories into walls on either story.
 */
namespace Torvolio.CaltaRa.Elements
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Resources;
	using System.Runtime.Serialization;

	using Torvolio.PrilaZo;
	using Torvolio.PrilaZo.Attributes;
	using Torvolio.PrilaZo.Collections;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Collections;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.CySolid;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Editing.AssignProperties;
	using Torvolio.CyCore.Tools;
	using Torvolio.CyCore.Quantities;
	using Torvolio.CaltaRa;
	using Torvolio.CaltaRa.Elements.Wall;
	using Torvolio.CaltaRa.Collections;
	using Torvolio.CaltaRa.Model;
	using Forms = System.Windows.Forms;
	using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;
	using Torvolio.CaltaRa.Controls;
	using Torvolio.CaltaRa.Elements.Layer;
	using Torvolio.CaltaRa.Resources;

	public partial class BaseWall : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider,
		IVolumeProvider, IAreaProvider, IChooseTargetOptionsProvider, ICustomTaskProvider, IReshapeable, ISnapable
	{
	// core attributes
		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Top)]
		public virtual BaseWallProperties Props
		{
			// Reads the BaseWallProperties entry from objectProps; the "as" cast gives null when
			// the entry is of another type, and the public constructor throws in that case.
			get{ return objectProps.GetTypedObject( typeof( Torvolio.CaltaRa.Elements.Wall.BaseWallProperties ), true ) as
					   Torvolio.CaltaRa.Elements.Wall.BaseWallProperties; }
		}
		/// <summary>
		/// Unlike Props, this may be null; the public constructor checks for that before use, while
		/// the internal constructor dereferences its argument directly.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strLayoutProps", AssignablePropertyType.Bottom,
			OptionsControlType = typeof(WallThicknessOptionsControl))]
		public BaseLayoutProperties LayoutProps
		{
			get
			{
				return objectProps.GetTypedObject(typeof(Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties)) as Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties;
			}
		}

		/// <summary>
		/// Dispatches on button.Data first and on button.Action second. A KeyValuePair&lt;Line2,
		/// double&gt; payload resizes by length whatever the action is, so its check has to stay
		/// first. The last branch only acts when Data is a KeyValuePair&lt;ButtonAction, Line2&gt;.
		/// </summary>
		public override void ViewMapButtonPressed(ViewMapButton button)
		{
			// data is ld.key = Line to change,
			// ld.value = length correction that is subtracted from the length difference
			// this calls ChangeElementDialog which creates a user controlled textbox to change the line length
			if(button.Data is KeyValuePair<Line2, double>)
			{
				// origLen = the original length of the line
				// dlg = a class created to allow the user to change the length of the line
				// dist = the difference between the new and old lengths

				KeyValuePair<Line2, double> ld = (KeyValuePair<Line2, double>)button.Data;
				// Example: a 4.0 line, 4.5 entered in the dialog and a correction of 0.1 in
				// ld.Value give dist = 4.5 - 4.0 - 0.1 = 0.4.
				double origLen = ld.Key.Length;				
				ChangeElementDialog dlg = new ChangeElementDialog();
				// The dialog starts with the current length rounded to 6 decimal places.
				dlg.Initialize(button.DevicePos, Strings.strWallLength, Strings.strWallLength, Torvolio.CyMath.Util.Round(origLen, 6), null);
				
				if(dlg.ShowDialog() == Forms.DialogResult.OK)
				{
					double dist = dlg.Length - origLen;
					dist -= ld.Value;
					//get a copy of the walls centerline
					Line3 origLine = new Line3(centerLine);
					// Only Extend's second argument carries the change; the first is zero.
					// origLine is built before this call, so the reshape event gets both the old
					// line and the changed one.
					centerLine.Extend(0, dist);

					BaseObjectEventDataReshaped eData = new BaseObjectEventDataReshaped(origLine, centerLine);
					Document.ReshapeObject(this, eData, true);
				}
			}
			else if (button.Action == ButtonAction.Renovate)
			{
				// Uses the 2D direction of the center line to choose the end handed to
				// ExtendWallTool: p2 when that direction is negative, p1 otherwise.
				Vector3 extendWall = (new Torvolio.CyMath.Geo2D.Line2(centerLine)).GetDirection().IsNegative() ? centerLine.p2 : centerLine.p1;
				ExtendWallTool tool = new ExtendWallTool(Document, Foil, "", true, this, extendWall);
				Document.ToolStack.Push(tool, true);
			}
			else if (button.Action == ButtonAction.ReverseDirection)
			{
				// A payload that is not an int counts as 0. Pressing the same number twice in a
				// row toggles bpx; a different number only records the new bpb. Example: bpb 1 and
				// a press with 1 flips bpx; a later press with 2 leaves bpx and stores 2.
				int num = button.Data is int ? (int)button.Data : 0;
				if (this.bpb == num)
					bpx = !bpx;
				bpb = num;
				// Removing the wall from the view managers and inserting it again makes them pick
				// up the changed flags.
				Document.ViewManRemove(this, true);
				Document.ViewManInsert(this, true);
			}
			else
			{
				if(button.Data is KeyValuePair<ButtonAction, Line2 >)
				{
					KeyValuePair<ButtonAction, Line2> vpm = (KeyValuePair<ButtonAction, Line2>)button.Data;
					
					double prevLen = vpm.Value.Length;
					MoveAndAdjustWallDialog dlg = new MoveAndAdjustWallDialog();
					// The dialog gets this wall, the segment's current length and the position of
					// the pressed button within ChangeButtons.
					dlg.Initialize(this, prevLen, ChangeButtons.IndexOf(button));

					if (dlg.ShowDialog() == Forms.DialogResult.OK)
					{
						// if we just wanted to adjust the ends of the wall, we are done now
						if (dlg.Adjusted)
							return;

						// Example: a segment of 3.0 and a new length of 3.5 give localDelta = 0.5.
						double localDelta = dlg.Length - prevLen;
						Torvolio.CyMath.Geo2D.Line2 centerLine2 = new Torvolio.CyMath.Geo2D.Line2(centerLine);
						Torvolio.CyMath.Geo2D.Line2 segment2 = new Torvolio.CyMath.Geo2D.Line2(vpm.Value);
						// determine in which direction to stretch/shrink the wall
						Vector2 perpendiculared = centerLine2.PerpendicularPoint(vpm.Value.p1);
						if(perpendiculared.GetDistanceTo(vpm.Value.p1) > perpendiculared.GetDistanceTo(vpm.Value.p2))
							segment2.SwapPoints();
						Vector3 distVec;
						// Growing uses -|localDelta| and shrinking uses +|localDelta| as the
						// collinear distance from segment2.p1, so the two cases move the wall in
						// opposite directions. An unchanged length falls into the else branch with
						// distance 0 and moves nothing.
						if(dlg.Length > vpm.Value.Length)
							distVec = new Vector3(segment2.CreateCollinearPoint(- Torvolio.CyMath.Util.Abs(localDelta)) - segment2.p1);
						else
							distVec = new Vector3(segment2.CreateCollinearPoint(Torvolio.CyMath.Util.Abs(localDelta)) - segment2.p1);
						// The whole wall is moved rather than reshaped, so its length stays the
						// same.
						Document.MoveObject(this, distVec, true);
					}
				}
			}
		}
		public override bool IsActive
		{
			get
			{
				// True only when exactly one object is selected and its guid is this wall's.
				return Document.SelectedObjects.Count == 1 &&
					Document.SelectedObjects[0].ObjectGuid == ObjectGuid;
			}
		}

		/// <summary>
		/// Material IDs stay -1 unless material 0 of the wall properties has a visualization
		/// material when a constructor runs.
		/// </summary>
		protected int topMatID = -1;
		protected int bottomMatID = -1;
		protected int lateralMatID = -1;
		
	// runtime data
		private readonly Vector3List anchorPoints = new Vector3List();
		private readonly Line3List measureIntersectionLines = new Line3List();

		/// <summary>
		/// Returned by SelectedWallSide; it starts as Top.
		/// </summary>
		private	WallFaceLocation selectedWallFace = WallFaceLocation.Top;
		public bool intersectAtBeginning = true;
		public bool intersectAtEnd = true;

		/// <summary>
		/// Here "thisWall*" names the candidate wall's side lines and "wall*" names this wall's
		/// side lines. The result has two entries, and either may be null: [0] is measured from a
		/// point on this wall's chosen side, and [1] from its p2 end when b_both_ends is set.
		/// </summary>
		private Line2[] GetWallOverlapLimits(BaseWall candidateWall, bool bothSegments,
			double z_offset = 0.0, bool b_both_ends = false) {
			// Both entries start null, so the early return below yields a pair of nulls.
			Line2[] result = new Line2[2];
			// A candidate already listed in intersectedWalls gets no limits.
			foreach(IntersectionWall iw in this.intersectedWalls) {
				if(iw.WallGuid == candidateWall.objectGuid)
					return result;
			}
			WallSide thisWallSide = candidateWall.WallSides[0];
			WallSide thisWallSideOpposite = candidateWall.WallSides[2];
			Torvolio.CyMath.Geo2D.Line2 thisWallLine = LineFromSegments(thisWallSide);
			// Every side line is turned so its direction is not negative. That gives the four
			// lines a common orientation, which the p1-based comparisons below rely on.
			if(thisWallLine.GetDirection().IsNegative())
				thisWallLine.SwapPoints();
			Torvolio.CyMath.Geo2D.Line2 thisWallLineOpposite = LineFromSegments(thisWallSideOpposite);
			if(thisWallLineOpposite.GetDirection().IsNegative())
				thisWallLineOpposite.SwapPoints();
			WallSide wallSide = this.WallSides[0];
			WallSide wallSideOpposite = this.WallSides[2];
			Torvolio.CyMath.Geo2D.Line2 wallLine = LineFromSegments(wallSide);
			if(wallLine.GetDirection().IsNegative())
				wallLine.SwapPoints();
			Torvolio.CyMath.Geo2D.Line2 wallLineOpposite = LineFromSegments(wallSideOpposite);
			if(wallLineOpposite.GetDirection().IsNegative())
				wallLineOpposite.SwapPoints();

			// make sure wallLine and thisWallLine are on the same side
			Torvolio.CyMath.Geo2D.Line2 usedLine = new Torvolio.CyMath.Geo2D.Line2(thisWallLine.p1,
				thisWallLine.p1.AddedToPoint(1.0, wallLine.GetDirection().Perpendiculared()));
			// A perpendicular through the candidate's p1, lengthened at both ends, is cut with
			// both sides of this wall; the side with the nearer cut becomes wallLine.
			usedLine.Extend(1000, 1000);
			Torvolio.CyMath.Vector2 localIntersection = new Torvolio.CyMath.Vector2();
			usedLine.IntersectLine(wallLine, localIntersection);
			Torvolio.CyMath.Vector2 localIntersection2 = new Torvolio.CyMath.Vector2();
			usedLine.IntersectLine(wallLineOpposite, localIntersection2);
			if(thisWallLine.p1.GetDistanceTo(localIntersection) >
				thisWallLine.p1.GetDistanceTo(localIntersection2)) {
				wallLine = wallLineOpposite;
			}

			// Same test in the other direction: the candidate side nearer to wallLine.p1 becomes
			// thisWallLine. localIntersection and localIntersection2 are reused as output points.
			Torvolio.CyMath.Geo2D.Line2 usedLine2 = new Torvolio.CyMath.Geo2D.Line2(wallLine.p1,
				wallLine.p1.AddedToPoint(1.0, wallLine.GetDirection().Perpendiculared()));
			usedLine2.IntersectLine(thisWallLine, localIntersection);
			usedLine2.IntersectLine(thisWallLineOpposite, localIntersection2);
			if(wallLine.p1.GetDistanceTo(localIntersection) >
				wallLine.p1.GetDistanceTo(localIntersection2)) {
				thisWallLine = thisWallLineOpposite;
			}

			// The start point moves away from wallLine.p1 only when z_offset is non-zero and
			// bothSegments is false. Example: z_offset 0.5 puts it at CreateCollinearPoint(0.5) on
			// wallLine.
			Torvolio.CyMath.Vector2 collinear_pt = (bothSegments || z_offset == 0) ? wallLine.p1 :
				wallLine.CreateCollinearPoint(z_offset);
			Torvolio.CyMath.Geo2D.Line2 line1 = new Torvolio.CyMath.Geo2D.Line2(collinear_pt,
				collinear_pt.AddedToPoint(1.0, wallLine.GetDirection().Perpendiculared()));
			line1.Extend(1000, 1000);
			Torvolio.CyMath.Vector2 isp = new Torvolio.CyMath.Vector2();
			Torvolio.CyMath.Geo2D.Line2.IntersectLineResult ilr = line1.IntersectLine(thisWallLine, isp);
			// A true intersection is always accepted. Any other non-parallel result is accepted
			// only when bothSegments is false; a parallel result never is.
			if((ilr == Torvolio.CyMath.Geo2D.Line2.IntersectLineResult.Intersection) ||
				((ilr != Torvolio.CyMath.Geo2D.Line2.IntersectLineResult.Parallel) && !bothSegments))
				result[0] = new Line2(collinear_pt, isp);

			// The second limit repeats the construction from wallLine.p2 and is then swapped, so
			// its p1 is the point found on the candidate's side.
			if(b_both_ends) {
				Torvolio.CyMath.Geo2D.Line2 line2 = new Torvolio.CyMath.Geo2D.Line2(wallLine.p2,
					wallLine.p2.AddedToPoint(1.0, wallLine.GetDirection().Perpendiculared()));
				line2.Extend(1000, 1000);
				ilr = line2.IntersectLine(thisWallLine, isp);
				if((ilr == Torvolio.CyMath.Geo2D.Line2.IntersectLineResult.Intersection) ||
					((ilr != Torvolio.CyMath.Geo2D.Line2.IntersectLineResult.Parallel) && !bothSegments))
					result[1] = new Line2(wallLine.p2, isp);
				//if there is a second point, the ends have to be changed so that the line starts at p2
				if(result[1] != null)
					result[1].SwapPoints();
			}
			return result;
		}

		/// <summary>
		/// Shortens line1 to the first endpoint of line2 that lies on line1 within 1e-5; p2 is
		/// tried only when p1 is not on line1. Returns true whenever such an endpoint is found,
		/// even when line1 is left unchanged. Example: line1 (0,0)-(5,0) and line2.p1 at (3,0) give
		/// line1 (0,0)-(3,0) and true.
		/// </summary>
		private bool AdjustLine(Torvolio.CyMath.Geo2D.Line2 line1, Torvolio.CyMath.Geo2D.Line2 line2)
		{
			if(line1.OnLineSegmentEx(line2.p1, true, 1e-5))
			{
				// The strict "<" leaves line1 unchanged when the point is line1.p2 itself.
				if(line1.p1.GetDistanceTo(line2.p1) < line1.Length)
					line1.p2.CopyValuesFrom(line2.p1);
				return true;
			}

			if(line1.OnLineSegmentEx(line2.p2, true, 1e-5))
			{
				if(line1.p1.GetDistanceTo(line2.p2) < line1.Length)
					line1.p2.CopyValuesFrom(line2.p2);

				return true;
			}

			return false;
		}

		// find  the distance between line.p1 and the next collinear line that intersects it

		private void AdjustLine(Torvolio.CyMath.Geo2D.Line2 line, System.Collections.Generic.List<BaseWall> candidateWalls)
		{
			// Temporarily lengthens the line by 100 through Extend's second argument. If no wall
			// cuts it, the same amount is taken back at the end.
			line.Extend(0, 100);
			double _d;
			bool found = false;
			Torvolio.CyMath.Geo2D.Line2.IntersectLineResult lineResult;
			foreach(BaseWall candidateWall in candidateWalls)
			{
				// Candidates must be another wall on the same foil whose height range overlaps
				// this wall's; ranges that only touch still count.
				if(candidateWall != this)
					if(candidateWall.Foil == this.Foil)
						if(!((candidateWall.LowerLevel + candidateWall.Height < this.lowerLevel) ||
							(candidateWall.LowerLevel > this.lowerLevel + this.Height)))
						{
							Torvolio.CyMath.Geo2D.Line2 candWallLine = LineFromSegments(candidateWall.WallSides[0]);
							Torvolio.CyMath.Geo2D.Line2 candWallLine_B = LineFromSegments(candidateWall.WallSides[2]);
							// dd = 0 stands for "no hit". A hit exactly at line.p1 therefore
							// counts as none, and so does any hit within 1e-5 of it.
							double dd = 0; //the distance between line and p1
							// find the first intersection for both candidate walls
							Torvolio.CyMath.Vector2 intSec = new Torvolio.CyMath.Vector2();
							lineResult = candWallLine.IntersectLineOnBothSegments(line, intSec);
							if(lineResult == Torvolio.CyMath.Geo2D.Line2.IntersectLineResult.Intersection)
								dd = line.p1.GetDistanceTo(intSec);
							Torvolio.CyMath.Vector2 intSec_B = new Torvolio.CyMath.Vector2();
							lineResult = candWallLine_B.IntersectLineOnBothSegments(line, intSec_B);
							if(lineResult == Torvolio.CyMath.Geo2D.Line2.IntersectLineResult.Intersection)
							{
								_d = line.p1.GetDistanceTo(intSec_B);
								if(dd == 0 || _d < dd)
								{
									dd = _d;
									intSec = intSec_B;
								}
							}
							// Each accepted hit moves p2 and shortens the line, so later
							// candidates have to be closer still. Example: at length 102, hits at
							// 10, then 5, then 20 leave the line at length 5.
							if(dd > 1e-5 && dd < line.Length)
							{
								line.p2.CopyValuesFrom(intSec);
								found = true;
							}
						}
			}
			if(!found)
				line.Extend(0, -100);
		}
		/// <summary>
		/// Finds an endpoint of this wall's side lines lying on one of the given wall's side lines.
		/// The search tries this wall's side 0 p1, then p2, and then side 2, matching against the
		/// given wall's side 0 first. It returns a line from the chosen point to an end of that
		/// wall's touched side. Unlike GetWallOverlapLimits, no line orientation is normalised
		/// here.
		/// </summary>
		private Line2 GetWallOverlapLimits_Reverse(BaseWall wall, bool bothSegments)
		{
			WallSide thisWallSide = wall.WallSides[0];
			WallSide thisWallOppositeSide = wall.WallSides[2];
			Torvolio.CyMath.Geo2D.Line2 thisWallLine = LineFromSegments(thisWallSide);
			Torvolio.CyMath.Geo2D.Line2 thisWallLineOpposite = LineFromSegments(thisWallOppositeSide);

			WallSide wallSide = this.WallSides[0];
			WallSide wallSideOpposite = this.WallSides[2];
			Torvolio.CyMath.Geo2D.Line2 wallLine = LineFromSegments(wallSide);
			Torvolio.CyMath.Geo2D.Line2 wallLineOpposite = LineFromSegments(wallSideOpposite);

			Torvolio.CyMath.Geo2D.Line2 result = new Torvolio.CyMath.Geo2D.Line2();

			wallLine.CreateCollinearPoint(wallLine.Length / 2);

			Torvolio.CyMath.Vector2 commonOverlapPoint = null;
			Torvolio.CyMath.Vector2 commonOverlapPointOpposite = null;

			// Each match also records the point at the same end of this wall's other side as the
			// alternative. A match on the given wall's side 2 makes that side the reference line.
			if(thisWallLine.OnLineSegmentEx(wallLine.p1))
			{
				commonOverlapPoint = wallLine.p1;
				commonOverlapPointOpposite = wallLineOpposite.p1;
			}
			if((commonOverlapPoint == null) && thisWallLineOpposite.OnLineSegmentEx(wallLine.p1))
			{
				commonOverlapPoint = wallLine.p1;
				commonOverlapPointOpposite = wallLineOpposite.p1;
				thisWallLine = thisWallLineOpposite;
			}
			else
			{
				if((commonOverlapPoint == null) && thisWallLine.OnLineSegmentEx(wallLine.p2))
				{
					commonOverlapPoint = wallLine.p2;
					commonOverlapPointOpposite = wallLineOpposite.p2;
				}

				if((commonOverlapPoint == null) && thisWallLineOpposite.OnLineSegmentEx(wallLine.p2))
				{
					commonOverlapPoint = wallLine.p2;
					commonOverlapPointOpposite = wallLineOpposite.p2;
					thisWallLine = thisWallLineOpposite;
				}

			}

			if(commonOverlapPoint == null)
			{
				if(thisWallLine.OnLineSegmentEx(wallLineOpposite.p1))
				{
					commonOverlapPoint = wallLineOpposite.p1;
					commonOverlapPointOpposite = wallLine.p1;
				}

				if((commonOverlapPoint == null) && thisWallLineOpposite.OnLineSegmentEx(wallLineOpposite.p1))
				{
					commonOverlapPoint = wallLineOpposite.p1;
					commonOverlapPointOpposite = wallLine.p1;
					thisWallLine = thisWallLineOpposite;
				}
				else
				{
					if((commonOverlapPoint == null) && thisWallLine.OnLineSegmentEx(wallLineOpposite.p2))
					{
						commonOverlapPoint = wallLineOpposite.p2;
						commonOverlapPointOpposite = wallLine.p2;
					}

					if((commonOverlapPoint == null) && thisWallLineOpposite.OnLineSegmentEx(wallLineOpposite.p2))
					{
						commonOverlapPoint = wallLineOpposite.p2;
						commonOverlapPointOpposite = wallLine.p2;
						thisWallLine = thisWallLineOpposite;
					}

				}
			}

			// determine which end of the line that should be extended/shortened
			if(commonOverlapPoint != null)
			{
				// Keeps whichever of the two candidate points is nearer to the reference end: p2
				// of the touched side when bothSegments is set, p1 otherwise. The result runs from
				// that point to the same end.
				if(bothSegments ? (commonOverlapPoint.GetDistanceTo(thisWallLine.p2) > commonOverlapPointOpposite.GetDistanceTo(thisWallLine.p2))
					: (commonOverlapPoint.GetDistanceTo(thisWallLine.p1) > commonOverlapPointOpposite.GetDistanceTo(thisWallLine.p1)))
					commonOverlapPoint = commonOverlapPointOpposite;

				result.p1.CopyValuesFrom(commonOverlapPoint);
				result.p2.CopyValuesFrom(bothSegments ? thisWallLine.p2 : thisWallLine.p1);
			}

			// Walls that meet the given wall in its middle clip the result through AdjustLine
			// against both of their sides. This wall and guids that do not resolve to a BaseWall
			// are skipped. When no point was found above, result keeps the values of new Line2()
			// and is still clipped here.
			foreach(IntersectionWall intersectingWall in wall.intersectedWalls)
			{
				if((intersectingWall.Location == IntersectionLocation.Between) && (intersectingWall.WallGuid != objectGuid))
				{
					BaseWall inWall = Document.FindBaseObjectByGuid(intersectingWall.WallGuid) as BaseWall;
					if(inWall != null)
					{
						thisWallSide = inWall.wallSides[0];
						thisWallOppositeSide = inWall.wallSides[2];
						thisWallLine = LineFromSegments(thisWallSide);
						thisWallLineOpposite = LineFromSegments(thisWallOppositeSide);
						AdjustLine(result, thisWallLine);
						AdjustLine(result, thisWallLineOpposite);
					}
				}
			}

			return result;
		}

		public bool MeasureActive
		{
			get;
			private set;
		}

		#region BaseWall Initialization

		/// <summary>
		/// Every BaseProperties in propsList is cloned into objectProps, and a BaseWallProperties
		/// among them is required. Layout thickness replaces the wall thickness only when positive.
		/// Layout bearing depth is copied only when non-zero and UseLayoutBearing is set.
		/// </summary>
		public BaseWall(Document doc, IAECModelNode parentNode, Vector3 p1, Vector3 p2, double ll, double ul, IList propsList) : base(doc)
		{
			ObjectVersion = 3;

			foreach(object obj in propsList)
				if(obj is Torvolio.CyCore.BaseProperties)
					objectProps.Add((Torvolio.CyCore.BaseProperties)((CyDialogData)obj).Clone());

			Torvolio.CaltaRa.Elements.Wall.BaseWallProperties wallprops = Props;
			if(wallprops == null)
			{
				throw new BaseArgumentException("BaseWall without BaseWallProperties.");
			}
			Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties wallLayoutprops = LayoutProps;

			if(wallLayoutprops != null)
			{
				if(wallLayoutprops.Thickness > 0)
					wallprops.Thickness = wallLayoutprops.Thickness; 

				double bearingDepth = wallLayoutprops.BearingDepth;
				if((! Util.NearZero(bearingDepth)) && (wallprops.UseLayoutBearing))
					wallprops.BearingDepth = bearingDepth;
			}

			wallSideNumInput = WallSideNumInput.None;
			intersectWithInserted = true;
			intersectedWalls = new ArrayList();
			layoutLocation = WallFaceLocation.Right;

			// Without a BStory parent, the current story of the environment's current building is
			// used.
			BStory story = parentNode as BStory;
			if(story == null)
			{
				Model.BEnvironment environment = AECManager.GetEnvironment(doc);
				story = environment.CurrentBuilding.CurrentStory;
			}
			
			wallprops.PanelingThickness[0] = story.Props.PanelingThicknessPreset;	// necessary for 'CalcWallLayerProps()'

			// These two lines must not be interchanged because 'CalcWallLayerProps()' is based on the user's choice wether to use basic walls or layers.
			SetUpPostWallMaterials();
			CalcWallLayerProps();

			if (doc == null)
			{
				doc = Application.ActiveDocument;
				objectDocument = doc;
			}

			BFoilAEC f = (BFoilAEC)story.CurrentFoil;
			lowerLevel = ll;
			upperLevel = ul;

			if(wallprops.WallType != WallType.StripFoundation)
			{
				// Except for strip foundations, a lower level that is near zero or below the
				// working plane snaps to the plane's z. An upper level that is not positive
				// becomes lowerLevel + Height - foil Level. Example: plane z 0.5, ll 0, ul 0,
				// Height 2.5 and Level 0 give 0.5 and 3.0.
				if(Util.NearZero(lowerLevel) || (lowerLevel < story.CurrentFoil.WorkingPlane.PlanePoint.z))
					lowerLevel = story.CurrentFoil.WorkingPlane.PlanePoint.z;
				if(upperLevel < 0 || Util.NearZero(upperLevel))
					upperLevel = lowerLevel + wallprops.Height - f.Props.Level;
			}

			// Height is recomputed from the levels for every wall type, strip foundations
			// included.
			wallprops.Height = upperLevel - lowerLevel;

			// Both ends are set to the lower level, so Length is the plan length of p1-p2.
			centerLine = new Line3(p1, p2);
			centerLine.p1.z = lowerLevel;
			centerLine.p2.z = lowerLevel;

			Length = centerLine.Length;
			transformation.Move(centerLine.p1);
			direction = p2 - p1;
			direction.Normalize();

			wallprops.Materials.CloneOrInstantiateVisuMaterials();
			wallprops.Materials.UpdateVisuMaterials(visualizationMaterials);

			if(wallLayoutprops != null)
				wallLayoutprops.Materials.CloneOrInstantiateVisuMaterials();

			// Top, bottom and lateral IDs all start from material 0. Materials 1 and 2 override
			// bottom and lateral only when their visualization material exists.
			if(wallprops.Materials[0].VisuMaterial != null)
			{
				topMatID = wallprops.Materials[0].VisuMaterialIndex;
				bottomMatID = topMatID;
				lateralMatID = topMatID;
				if(wallprops.Materials[1].VisuMaterial != null)
					bottomMatID = wallprops.Materials[1].VisuMaterialIndex;
				if(wallprops.Materials[2].VisuMaterial != null)
					lateralMatID = wallprops.Materials[2].VisuMaterialIndex;
			}

			segmentMatIDs = new SegmentMatIDs();

			// The public path builds the solid geometry as well, right after the primal geometry.
			BuildPrimalGeometry(false);
			ConstructSolidGeometry();
			drawingPriority = AECManager.wallDrawingPriority;
		}

		/// <summary>
		/// This path has no document, no story lookup and no level correction. The center line
		/// keeps the z values of p1 and p2. The two property objects are added as passed, without
		/// Clone, and wallLayoutProps must not be null. Only primal geometry is built, with no
		/// solid.
		/// </summary>
		internal BaseWall(Vector3 p1, Vector3 p2, double ll, double ul, BaseWallProperties wallProps,
			BaseLayoutProperties wallLayoutProps) : base((Document)null)
		{
			objectProps.Add(wallProps);
			objectProps.Add(wallLayoutProps);

			if(wallLayoutProps.Thickness > 0)
				wallProps.Thickness = wallLayoutProps.Thickness;

			wallSideNumInput = WallSideNumInput.None;
			intersectWithInserted = true;
			intersectedWalls = new ArrayList();
			layoutLocation = WallFaceLocation.Right;

			SetUpPostWallMaterials();
			CalcWallLayerProps();

			lowerLevel = ll;
			upperLevel = ul;

			centerLine = new Line3(p1, p2);
			Length = centerLine.Length;
			transformation.Move(p1);
			direction = p2 - p1;
			direction.Normalize();

			// The visualization materials of both property sets are instantiated and written into
			// visualizationMaterials.
			wallProps.Materials.InstantiateVisuMaterials( true );
			wallProps.Materials.UpdateVisuMaterials( visualizationMaterials );

			wallLayoutProps.Materials.InstantiateVisuMaterials( true );
			wallLayoutProps.Materials.UpdateVisuMaterials( visualizationMaterials );

			if(wallProps.Materials[0].VisuMaterial != null)
			{
				topMatID = wallProps.Materials[0].VisuMaterialIndex;
				bottomMatID = topMatID;
				lateralMatID = topMatID;
				if(wallProps.Materials[1].VisuMaterial != null)
					bottomMatID = wallProps.Materials[1].VisuMaterialIndex;
				if(wallProps.Materials[2].VisuMaterial != null)
					lateralMatID = wallProps.Materials[2].VisuMaterialIndex;
			}

			segmentMatIDs = new SegmentMatIDs();
			BuildPrimalGeometry(false);
		}
		/// <summary>
		/// The geometry fields and segment material IDs come from clones of the source's. The two
		/// fixed intersected walls are the same objects the source refers to. intersectedWalls
		/// starts empty, and the wall sides are rebuilt with this wall as their owner.
		/// </summary>
		public BaseWall(BaseWall source) : base(source)
		{
			intersectWithInserted = source.IntersectWithInserted;
			layoutLocation = source.layoutLocation;
			lowerLevel = source.lowerLevel;
			upperLevel = source.upperLevel;
			centerLine = (Line3)source.CenterLine.Clone();
			direction = (Vector3)source.Direction.Clone();
			topViewEdges = (Poly2)source.topViewEdges.Clone();
			topViewEdgesIntersected = (Poly2)source.topViewEdgesIntersected.Clone();
			innerPoly = (Poly2)source.innerPoly.Clone();
			bpv = source.bpv;

			wallSides = new WallSideArray( source.wallSides );
			wallSides.Owner = this;

			beginningWall = source.FixedIntersectedWallBeginning;
			endingWall = source.FixedIntersectedWallEnd;

			topMatID = source.topMatID;
			bottomMatID = source.bottomMatID;
			lateralMatID = source.lateralMatID;

			segmentMatIDs = new SegmentMatIDs( source.segmentMatIDs );

			intersectedWalls = new ArrayList();

			CalcWallLayerProps();
			SetUpPostWallMaterials();
		}
		/// <summary>
		/// The keys read with GetValue are required, and a missing one throws
		/// SerializationException. The other keys are found by scanning the stream, so a missing
		/// optional key leaves its field as it was.
		/// </summary>
		protected BaseWall(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			intersectWithInserted = (bool)info.GetValue("IntersectWithInserted", typeof(bool));
			layoutLocation = (WallFaceLocation)info.GetValue("LayoutLocation", typeof(WallFaceLocation));
			lowerLevel = (double)info.GetValue("LowerLevel", typeof(double));
			upperLevel = (double)info.GetValue("UpperLevel", typeof(double));
			centerLine = (Line3)info.GetValue("CenterLine", typeof(Line3));
			direction = (Vector3)info.GetValue("Direction", typeof(Vector3));

			topMatID = (int)info.GetValue("TopMatID", typeof(int));
			bottomMatID = (int)info.GetValue("BottomMatID", typeof(int));
			lateralMatID = (int)info.GetValue("LateralMatID", typeof(int));

			SerializationInfoEnumerator seInfoEnum = info.GetEnumerator();
			while(seInfoEnum.MoveNext())
			{
				// The older name "InnerMatIDs" may hold either a plain ArrayList or SegmentMatIDs.
				// With an ArrayList, segmentMatIDs starts empty.
				if( string.CompareOrdinal( seInfoEnum.Name, "InnerMatIDs" ) == 0 )
				{
					// A legacy ArrayList payload is kept in bpe.
					if(seInfoEnum.ObjectType == typeof(System.Collections.ArrayList))
					{
						bpe = (System.Collections.ArrayList)seInfoEnum.Value;
						segmentMatIDs = new SegmentMatIDs();
					}
					else if(seInfoEnum.ObjectType == typeof(SegmentMatIDs))
					{
						segmentMatIDs = (SegmentMatIDs) seInfoEnum.Value;
					}
				}
				else if( string.CompareOrdinal( seInfoEnum.Name, "SegmentMatIDs" ) == 0 )
				{
					segmentMatIDs = (SegmentMatIDs) seInfoEnum.Value;
				}

				else if( string.CompareOrdinal( seInfoEnum.Name, "Innerpoly" ) == 0 )
                {
					innerPoly = (Poly2)seInfoEnum.Value;
                }

				else if( string.CompareOrdinal( seInfoEnum.Name, "TopViewEdgesIntersected" ) == 0 )
				{
					topViewEdgesIntersected = (Poly2)seInfoEnum.Value;
				}

				else if( string.CompareOrdinal( seInfoEnum.Name, "TopViewEdges" ) == 0 )
				{
					topViewEdges = (Poly2)seInfoEnum.Value;
				}
				else if( string.CompareOrdinal( seInfoEnum.Name, "IsGroupObject" ) == 0 )
				{
					// Only the presence of this key counts; its value is never read.
					bpv = true;
				}
			}

			// Streams with ObjectVersion 2 or lower carry no fixed-wall guids. For newer ones a
			// missing guid is logged and both guids fall back to Guid.Empty.
			if(ObjectVersion > 2)
			{
				try
			    {
					beginningWallGuid = (Guid)info.GetValue("FixedIntersectedWallBeginning", typeof(Guid));
					endingWallGuid = (Guid)info.GetValue("FixedIntersectedWallEnd", typeof(Guid));
			    }
         		catch(SerializationException exc)
			    {
                    Logging.Log(this, "Deserialization constructor", exc.Message, LoggingType.Error);
					beginningWallGuid = Guid.Empty;
					endingWallGuid = Guid.Empty;
			    }
			}
			else
			{
				beginningWallGuid = Guid.Empty;
				endingWallGuid = Guid.Empty;
			}
			intersectedWalls = new System.Collections.ArrayList();
		}
		#endregion

		/// <summary>
		/// bps makes the cleanup run once: bpi is disposed only on an explicit Dispose call.
		/// base.Dispose runs even if that throws.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			try
			{
				if(!bps)
				{
					if(disposing && bpi != null)
						bpi.Dispose();
					bps = true;
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		public bool IntersectWithInserted
		{
			get { return intersectWithInserted; }
			set { intersectWithInserted = value; }
		}

		public WallFaceLocation LayoutLocation
		{
			get{ return this.layoutLocation; }
			set{ this.layoutLocation = value; }
		}
		
		/// <summary>
		/// Thickness, Length and Height read and write Props, so they need the BaseWallProperties
		/// entry to exist.
		/// </summary>
		public double Thickness
		{
			get{ return Props.Thickness; }
			set{ Props.Thickness = value; }
		}
		public double Length
		{
			get{ return Props.Length; }
			set{ Props.Length = value; }
		}
		/// <summary>
		/// Setting LowerLevel or UpperLevel changes only the field. Props.Height is not recomputed
		/// here, unlike in the public constructor.
		/// </summary>
		public double LowerLevel
		{
			get{ return lowerLevel; }
			set{ lowerLevel = value; }
		}
		public double UpperLevel
		{
			get{ return upperLevel; }
			set{ upperLevel = value; }
		}
		/// <summary>
		/// The getter hands out the wall's own line, so changing it changes the wall. The setter
		/// copies values into that same object, so references already held stay current.
		/// </summary>
		public Line3 CenterLine
		{
			get{ return centerLine; }
			set{ centerLine.CopyValuesFrom( value ); }
		}
		public Vector3 Direction
		{
			get{ return direction; }
		}
		public double Height
		{
			get{ return Props.Height; }
			set{ Props.Height = value; }
		}
		public Poly2 TopViewEdges
		{
			get{ return topViewEdges; }
		}
		public Poly2 InnerPoly
		{
			get{ return innerPoly; }
		}
		public Poly2 TopViewEdgesIntersected
		{
			get{ return topViewEdgesIntersected; }
		}
		public WallSideArray WallSides
		{
			get{ return wallSides; }
		}

		public int LateralMatID
		{
			get{ return lateralMatID; }
		}
		public bool VisuObjectCreated
		{
			get{ return visualizationObject != null; }
		}

		public bool IsDormerWall
		{
			get{ return (Parent != null &&  Parent is BaseDormer); }
		}

		/// <summary>
		/// Falls back to the application's active foil when this wall has no foil.
		/// </summary>
		public BStory ParentStory
		{
			get
			{
				if( this.Foil != null )
					return AECManager.GetStoryFromFoil( Document, Foil );
				else
					return AECManager.GetStoryFromFoil( 
						Document, Application.ActiveFoil );
			}
		}

		public virtual bool IsInsertionWall
		{
			get
			{
				BaseWallProperties props = (BaseWallProperties)Props;
				// This depends on the enum order: every WallType value from Basement to FinWindow
				// counts, here the kinds up to the room-dividing wall, so that a dividing wall is
				// joined to the walls it meets like the others.
				if((props.WallType >= WallType.Outer)
					&& (props.WallType <= WallType.DivideRoom))
				{
					return true;
				}
				return false;
			}
		}

		public bool IsInterim
		{
			get{ return isInterim; }
			set{ isInterim = value; }
		}
		/// <summary>
		/// The hull solid is built on first access, when bpi is still null.
		/// </summary>
		public virtual Solid HullSolid
		{
			get{
				if( bpi == null )
					ConstructVisuSolid();
				return bpi;
			}
		}

		public WallFaceLocation SelectedWallSide
		{
			get{ return selectedWallFace; }
		}
		public WallSegment SelectedSegment
		{
            get { return bpk; }
		}
		public IntersectionMode IntersectionMode
		{
			get{ return ((BaseWallProperties)Props).IntersectionMode; }
		}
		public bool GeometryChanged
		{
			get{ return bpl; }
		}
		/// <summary>
		/// Unlike the copy constructor, deserialization restores only the guids of these walls, not
		/// the walls themselves.
		/// </summary>
		public BaseWall FixedIntersectedWallBeginning
		{
			get{ return beginningWall; }
			set{ beginningWall = value; }
		}
		public BaseWall FixedIntersectedWallEnd
		{
			get{ return endingWall; }
			set{ endingWall = value; }
		}
		/// <summary>
		/// Gets or sets whether the top view edges will be shown.
		/// </summary>
		public bool ShowTopViewEdges
		{
			get { return bpq; }
			set { bpq = value; }
		}
		public override void FinalizeUpdate(bool initializeResult)
		{
			base.FinalizeUpdate (initializeResult);
			// enableViewMansAgain records whether the view managers have to be re-enabled; the
			// finally block does this only in that case.
			bool enableViewMansAgain = Document.DisableAllViewMans(ViewManUpdateFlags);

			//this have to be done the first time
			if(bpw)
			{
				bpw = false;
				// The same line is passed as both the old and the new center line, which raises a
				// reshape without changing the geometry.
				BaseObjectEventDataReshaped eData = new BaseObjectEventDataReshaped(centerLine, centerLine);
				Document.ReshapeObject(this, eData, false);
			}
			try
			{
				bool b_match_openings = false;
				BaseOpeningList current_large_openings = new BaseOpeningList();
				// First pass: for each opening of this wall that overlaps this wall's story, walls
				// returned by GetWallsFromAdjacentStory are updated and then have that opening cut
				// out.
				foreach(BaseOpening o in this.Openings)
				{
					//work with large openings with more than one foil
					if(AECManager.OpeningOverlapsStory(o, this.Foil))
					{
						current_large_openings.Add(o);
						b_match_openings = true;
					}
				}
				if(b_match_openings)
				{
					foreach(BaseOpening cand_o in current_large_openings)
					{
						BaseWallList walls_to_resize = GetWallsFromAdjacentStory(cand_o, true, true);
						if(walls_to_resize != null)
							if(walls_to_resize.Count > 0)
							{
								foreach(BaseWall cwl in walls_to_resize)
								{
									//update the specific wall
									AECManager.UpdateOneWall(cwl, true);
									// Each wall leaves the view managers before the cut and is
									// inserted again after it, so the views show the cut geometry.
									Document.ViewManRemove(cwl, false);
									cwl.CutOutOpening(cand_o);
									Document.ViewManInsert(cwl, false);
								}
							}
					}
				}
				// Second pass, with the flag and list reset: openings of adjacent-story walls that
				// overlap this foil and hit this wall are cut into this wall.
				b_match_openings = false;

				//check whether this wall is open in neighbour foil
				current_large_openings.Clear();
				//look into walls carrying openings
				BaseWallList walls_to_check_for_opening = GetWallsFromAdjacentStory(null, false, true);
				if((walls_to_check_for_opening != null) && (walls_to_check_for_opening.Count > 0))
				{
					foreach(BaseWall cand_w in walls_to_check_for_opening)
					{
						//find the large opening that hits this wall
						foreach(BaseOpening cand_o in cand_w.Openings)
						{
							//work with large openings with more than one foil
							if(AECManager.OpeningOverlapsStory(cand_o, this.Foil) && AECManager.OpeningHitsWall(cand_o, this))
							{
								current_large_openings.Add(cand_o);
								b_match_openings = true;
							}
						}
					}
					if(b_match_openings) // found an opening for this wall - the wall has to be cut
					{
						Document.ViewManRemove(this, false);
						foreach(BaseOpening cand_o in current_large_openings)
						{
							this.CutOutOpening(cand_o);
						}
						Document.ViewManInsert(this, false);
					}
				}
			}
			finally
			{
            	if(enableViewMansAgain)
	                Document.EnableAllViewMans(true);
			}
		}
	}
}
