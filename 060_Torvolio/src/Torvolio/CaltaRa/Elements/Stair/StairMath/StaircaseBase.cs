/*
 * Turns a stair's input polygon and properties into stair geometry. CreateCurves offsets the
 * polygon into left and right border curves and three walking curves. Compute picks step count,
 * going and rise, writes them back into the shared BaseStairProperties, and then ComputeDivision
 * divides the walking curves and iterates a StaircaseDisoration until the winder treads are wide
 * enough. GetBorderPoly unrolls each border element into a (distance, height) profile, maps it
 * into 3D and fills each StepPoint's mInvolutePts, which GetStepPolys triangulates into tread
 * surfaces. ReplacementSolid chains these steps through shared fields, so its call order must stay
 * as written.
 */
using System;
using System.Text;
using System.Collections;
using System.Diagnostics;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
	/// <summary>
	/// Base stair model that holds the curves built from mProps and the StaircaseDisoration made by
	/// ComputeDivision. Its virtual members Flights, ArcElements, CreateSolids and CutStartAndEnd
	/// return null or do nothing here.
	/// </summary>
	public class StaircaseBase
	{
		/// <summary>
		/// Held by reference. Compute writes StairLength, StairSteps, Going and StepHeight back
		/// into it, and AdjustLastSegment and ChangeStairLenght move points of its InputPolygon in
		/// place.
		/// </summary>
		public BaseStairProperties mProps;
		/// <summary>
		/// Signed offsets of the left and right border curves from the input polygon, set by
		/// CreateCurves from InputMode. In every mode left minus right equals StairWidth (Center:
		/// +W/2 and -W/2, Right: W and 0, Left: 0 and -W).
		/// </summary>
		internal double mBorderDistanceLeft;
		internal double mBorderDistanceRight;
		internal double mXOffset;
		/// <summary>Where a landing stair's flight starts on the landing stair's walking line.</summary>
		internal double mStartOffset;
		/// <summary>
		/// Rebuilt by each ComputeDivision. CreateNewels, CreateStaves, CreateRail and the sCBase
		/// overload of GetSteps use it without a null check, so they must follow a ComputeDivision
		/// that got past its creation.
		/// </summary>
		internal StaircaseDisoration mDisoration;
		/// <summary>
		/// Read only by GetBorderPoly, where eHorizCut lengthens the last curve element's profile
		/// by a bottom edge offset.
		/// </summary>
		internal eFlightEndTyp mFlightEndTyp;
		internal bool mOption;
		/// <summary>
		/// Height of the replacement solid's base face. It is fixed by the first AddBaseEdge call
		/// after ReplacementSolid resets mComputeBaseLevel.
		/// </summary>
		private double mBaseLevel;
		/// <summary>
		/// Set by ReplacementSolid: whether the replacement solid lies above the stair, and the
		/// extra height added below or above it.
		/// </summary>
		private bool mAboveStair;
		private double mAddHeight;
		private double mHeightDelta;
		/// <summary>
		/// Height handed from CreateStartFace to CreateEndFace; CreateEndFace reads it before it
		/// overwrites it.
		/// </summary>
		private double mLevelOffset;
		/// <summary>
		/// End face corners, written by CreateEndFace; CreateBaseFace reads only their XY to
		/// replace the border curves' last points.
		/// </summary>
		private Vector3 mEndPointLeft;
		private Vector3 mEndPointRight;
		/// <summary>
		/// Built by CreateCurves and null until then. The walking line lies halfway between the
		/// borders; the left and right walking lines lie a small margin inside each border.
		/// </summary>
		private StairCurve mCurveBorderLeft;
		private StairCurve mCurveBorderRight;
		private StairCurve mCurveWalkingLine;
		private StairCurve mCurveWalkingLineLeft;
		private StairCurve mCurveWalkingLineRight;
		/// <summary>
		/// While true, the next AddBaseEdge call recomputes mBaseLevel. That call then clears the
		/// flag, so all later border polygons share the same level.
		/// </summary>
		private bool mComputeBaseLevel = true;
		/// <summary>
		/// Upper limit for the straight piece between two arcs that ComputeDivision may merge into
		/// one winder region. The limit actually used is the smaller of this value and 1.25 times
		/// Going.
		/// </summary>
		private double mMaxSmallLineLength = 0.5d;
		/// <summary>
		/// Only stores the properties; no curve exists until CreateCurves or Compute runs.
		/// </summary>
		public StaircaseBase(BaseStairProperties props)
		{
			this.mProps = props;
		}
		public StairCurve CurveBorderLeft
		{
			get
			{
				return this.mCurveBorderLeft;
			}
		}
		public StairCurve CurveBorderRight
		{
			get
			{
				return this.mCurveBorderRight;
			}
		}
		public StairCurve CurveWalkingLine
		{
			get
			{
				return this.mCurveWalkingLine;
			}
		}
		public StairCurve CurveWalkingLineLeft
		{
			get
			{
				return this.mCurveWalkingLineLeft;
			}
		}
		public StairCurve CurveWalkingLineRight
		{
			get
			{
				return this.mCurveWalkingLineRight;
			}
		}
		/// <summary>
		/// Builds all five curves and takes the walking line length as StairLength. With StairSteps
		/// below 1, the rise-to-run search sets StairSteps, Going and StepHeight; a failed search
		/// leaves them unchanged. Otherwise Going follows from the fixed count. Returns false if
		/// building the curves or the division fails.
		/// </summary>
		public virtual bool Compute()
		{
			if (!this.CreateCurves(true, true))
			{
				return false;
			}
			this.mProps.StairLength = this.CurveWalkingLine.Lenght;
			if (this.mProps.StairSteps < 1)
			{
				double riseStep;
				int num;
				double num2;
				if (this.ComputeRiseToRunRatio(this.mProps.StairHeight, this.mProps.StairLength, out num, out riseStep, out num2))
				{
					this.mProps.StairSteps = num;
					this.mProps.Going = num2;
					this.mProps.StepHeight = riseStep;
				}
			}
			else
			{
				// StairSteps - 1 goings share the walking line. For example, a 3.0 line with 13
				// steps gives a going of 0.25.
				this.mProps.Going = this.CurveWalkingLine.Lenght / ((double)(this.mProps.StairSteps - 1));
			}
			if (!this.ComputeDivision())
			{
				return false;
			}
			return true;
		}
		/// <summary>
		/// Set on the flights a landing stair builds between its landings.
		/// </summary>
		internal bool IsLandingFlight { get; set; }

		/// <summary>
		/// One going fewer than steps, the same divisor Compute uses. ChangeGoing multiplies a
		/// going by this count to get a stair length.
		/// </summary>
		public virtual int GetCntGoings()
		{
			return this.mProps.StairSteps - 1;
		}
		internal bool AdjustLastSegment()
		{
			try
			{
				int last = this.CurveWalkingLine.Elements.Count - 1;
				double lastLength = this.CurveWalkingLine.Elements[last].GetElemLenght();
				double missing = this.mProps.StairLength - this.CurveWalkingLine.Lenght;
				if (lastLength + missing > this.mProps.StairWidth / 2.0)
				{
					Poly3 polygon = this.mProps.InputPolygon;
					Vector3 start = polygon.Points[polygon.PointCount - 2];
					Vector3 end = polygon.Points[polygon.PointCount - 1];
					Vector3 direction = end - start;
					direction.Normalize();
					// A negative gap flips the direction, so the same step also shortens the
					// polygon.
					direction *= missing;
					polygon.Points[polygon.PointCount - 1] = end + direction;
					if (!this.CreateCurves(true, true))
					{
						return false;
					}
				}
				else if (((CyDialogData)this.mProps).Changed)
				{
					string text = ResourceHelper.GetString("strMinStairvalue");
					string caption = ResourceHelper.GetString("strMessCaption");
					MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
				}
				return true;
			}
			catch
			{
			}
			return false;
		}
		/// <summary>
		/// Virtual so a derived stair can apply its own step rule; here it calls the static search.
		/// </summary>
		public virtual bool ComputeRiseToRunRatio(double height, double len, out int cntSteps, out double heightStep, out double going)
		{
			return StaircaseBase.ComputeOptimumRiseToRunRatio(height, len, out cntSteps, out heightStep, out going);
		}
		/// <summary>
		/// Picks the step count whose rise and run best fit 2 * rise + run = 0.63, starting from
		/// risers of about 0.1 and removing one per pass while the deviation keeps shrinking.
		/// Example: height 2.8, len 3.5 starts at 29 and stops at 15, where 2 * 0.187 + 0.25 is
		/// closest to 0.63. Returns false when the height gives fewer than two risers.
		/// </summary>
		public static bool ComputeOptimumRiseToRunRatio(double height, double len, out int cntSteps, out double heightStep, out double going)
		{
			cntSteps = 0;
			heightStep = 0.16;
			going = 0.26;
			double stepRule = 0.63;
			// Starts at about one riser per 0.1 of height, truncated. A height under 0.1 gives a
			// count below 2 and fails at once.
			int num = (int)(height / 0.1 + 1.0);
			if (num < 2)
			{
				return false;
			}
			double lastDeviation = 1E+99;
			// At most 100 passes. A pass that does not worsen the deviation lowers the count by
			// one, so after the break num is one below the best count.
			for (int i = 0; i < 100; i++)
			{
				if (num < 2)
				{
					break;
				}
				double run = len / (double)(num - 1);
				double rise = height / (double)num;
				double deviation = stepRule - (2.0 * rise + run);
				if (Util.Abs(deviation) > lastDeviation)
				{
					break;
				}
				num--;
				lastDeviation = Util.Abs(deviation);
			}
			// Adding one back restores the best count found. Going and rise are then recomputed
			// from it with the same formulas as in the loop.
			if (num > 1)
			{
				cntSteps = num + 1;
				going = len / (double)(cntSteps - 1);
				heightStep = height / (double)cntSteps;
				return true;
			}
			return false;
		}
		/// <summary>
		/// Returns null here; a stair with several flights can override it.
		/// </summary>
		public virtual StaircaseBase[] Flights
		{
			get
			{
				return null;
			}
		}
		public virtual CurveBaseEleCollection ArcElements
		{
			get
			{
				return null;
			}
		}
		internal virtual void CutStartAndEnd(Solid s1, Solid s2)
		{
		}
		/// <summary>
		/// Divides the three walking curves into StairSteps - 1 goings and groups the walking
		/// line's arcs into winder regions, each with a range along the line. It then runs the
		/// StaircaseDisoration iteration until every going is wide enough. Missing curves or a
		/// failed division throw, are logged and return false. Once the division succeeds, the
		/// method returns true even if the fallback loop ends without reaching its width.
		/// </summary>
		internal bool ComputeDivision()
		{
			try
			{
				StairCurve curveWalkingLine = this.CurveWalkingLine;
				StairCurve curveWalkingLineLeft = this.CurveWalkingLineLeft;
				StairCurve curveWalkingLineRight = this.CurveWalkingLineRight;
				if ((curveWalkingLine == null) || (curveWalkingLineLeft == null) || (curveWalkingLineRight == null))
				{
					throw new BaseArgumentException(ResourceHelper.GetString("ErrStairDivisionCurveNotPosible"));
				}
				this.mDisoration = new StaircaseDisoration(this);
				// Sizes the region list to one more than the input polygon's point count.
				this.mDisoration.SetCountEle(this.mProps.InputPolygon.Points.Count + 1);
				if (!curveWalkingLine.DivideCurve(this.mProps.StairSteps - 1, this.mProps.Going, this.mProps.StepHeight))
				{
					throw new BaseArgumentException(ResourceHelper.GetString("ErrStairDivisionCurveNotPosible"));
				}
				if (!curveWalkingLineLeft.DivideCurve(this.mProps.StairSteps - 1, this.mProps.Going, this.mProps.StepHeight))
				{
					throw new BaseArgumentException(ResourceHelper.GetString("ErrStairDivisionCurveNotPosible"));
				}
				if (!curveWalkingLineRight.DivideCurve(this.mProps.StairSteps - 1, this.mProps.Going, this.mProps.StepHeight))
				{
					throw new BaseArgumentException(ResourceHelper.GetString("ErrStairDivisionCurveNotPosible"));
				}
				int i = 0;
				int num = 0;
				int num2 = 0;
				double num3 = 0.0;
				double num4 = 0.0;
				// Scans the walking line for arcs. Each arc opens a region starting at num3, whose
				// end num4 may grow over the following elements before SetElement stores it; num
				// counts stored regions.
				while (i < curveWalkingLine.Elements.Count)
				{
					if (curveWalkingLine.IsArc(i) && curveWalkingLine.GetElementStart(i, ref num3))
					{
						bool flag = true;
						num4 = num3;
						while (flag)
						{
							flag = false;
							// Pattern arc, line, arc. If the arcs turn the same way, or the
							// connecting line is at least min(1.25 * Going, mMaxSmallLineLength)
							// long, the first arc stays its own region. A shorter line between
							// arcs turning opposite ways joins both arcs into one region. Example:
							// Going 0.25 gives a limit of min(0.3125, 0.5) = 0.3125.
							if (curveWalkingLine.IsLine(i + 1) && curveWalkingLine.IsArc(i + 2))
							{
								double num5 = Util.Min(1.25 * this.mProps.Going, this.mMaxSmallLineLength);
								double num6 = curveWalkingLine.GetElementLength(i + 1);
								if (curveWalkingLine.IsSameDirection(i, i + 2))
								{
									curveWalkingLine.GetElementStart(i, ref num4);
									num4 += curveWalkingLine.GetElementLength(i);
									num2 = 1;
								}
								else if (num6 < num5)
								{
									curveWalkingLine.GetElementStart(i + 2, ref num4);
									num4 += curveWalkingLine.GetElementLength(i + 2);
									num2 = 2;
									// IsArc(i + 2) was already checked and the directions differ
									// here, so flag is true. The scan continues from the later
									// arc, chaining further opposite-turning arcs into the same
									// region.
									flag = (curveWalkingLine.IsArc(i + num2) && !curveWalkingLine.IsSameDirection(i, i + num2));
								}
								else
								{
									curveWalkingLine.GetElementStart(i, ref num4);
									num4 += curveWalkingLine.GetElementLength(i);
									num2 = 1;
								}
								// Skips the consumed elements; with the outer i++, the next scan
								// starts at the element after them.
								i += num2;
							}
							else if (curveWalkingLine.IsArc(i + 1))
							{
								if (curveWalkingLine.IsSameDirection(i, i + 1))
								{
									curveWalkingLine.GetElementStart(i, ref num4);
									num4 += curveWalkingLine.GetElementLength(i);
									// Adjacent arcs turning the same way stay separate regions. i
									// is not advanced, so the outer loop visits the second arc
									// next.
									num2 = 0;
								}
								else
								{
									curveWalkingLine.GetElementStart(i + 1, ref num4);
									num4 += curveWalkingLine.GetElementLength(i + 1);
									num2 = 1;
									// As in the line case, flag is true here, so adjacent arcs
									// with opposite turns, and any further ones, join one region.
									flag = (curveWalkingLine.IsArc(i + num2) && !curveWalkingLine.IsSameDirection(i, i + num2));
								}
								i += num2;
							}
							else
							{
								// An arc followed by neither a line-arc pair nor an arc ends its
								// own region.
								curveWalkingLine.GetElementStart(i, ref num4);
								num4 += curveWalkingLine.GetElementLength(i);
							}
							if (!flag)
							{
								// A region is stored only once its chain ends, and num grows only
								// when SetElement accepts it.
								if (this.mDisoration.SetElement(num, num3, num4))
								{
									num++;
								}
							}
						}
					}
					i++;
				}
				// Each region's limits run from the previous limit (0 for the first) to the
				// midpoint between its end and the next region's start. The last region ends half
				// a going before the line's end. Example: regions 1.0-1.8 and 2.6-3.4 on a 4.5
				// line with Going 0.25 get limits 0-2.2 and 2.2-4.375.
				double num8 = 0.0;
				double num9 = curveWalkingLine.Lenght - 0.5 * this.mProps.Going;
				for (num = 0; num < this.mDisoration.Elements.Count; num++)
				{
					StaircaseDisorationElement aele = this.mDisoration.Elements[num];
					StaircaseDisorationElement aele2 = this.mDisoration.Elements[num + 1];
					if (aele2 != null)
					{
						num9 = 0.5 * (aele.mdEndDistance + aele2.mdStartPos);
					}
					aele.SetElementLimits(num8, num9);
					num8 = num9;
					// Reset so that a region without a successor gets the default end.
					num9 = (curveWalkingLine.Lenght - 0.5 * this.mProps.Going);
				}
				bool flag2 = true;
				bool flag3 = false;
				long num10 = 0L;
				long num11 = this.mDisoration.Elements.Count;
				// Minimum going the main loop accepts for a winder step.
				double ock = 0.08d;
				this.mDisoration.InitParameter(3, 0.0);
				flag2 = true;
				num10 = 0L;
				// Main loop of at most 10 passes. Each pass re-inits, runs StepDisoration on each
				// region until one fails, then calls SetDisoStepnRight. A failed region or step
				// assignment calls SetCountVerziehungsStepnPlusPlus and retries, and so does any
				// region or overall minimum going under ock.
				while (flag2 && num10 < 10L)
				{
					this.mDisoration.Init();
					num = 0;
					flag3 = true;
					while (num < num11 && flag3)
					{
						flag3 = this.mDisoration.Elements[num].StepDisoration();
						num++;
					}
					if (!flag3)
					{
						this.mDisoration.SetCountVerziehungsStepnPlusPlus();
					}
					else
					{
						flag2 = !this.mDisoration.SetDisoStepnRight();
						if (flag2)
						{
							this.mDisoration.SetCountVerziehungsStepnPlusPlus();
						}
						else
						{
							for (num = 0; num < num11; num++)
							{
								// Each region whose narrowest going is under ock gets its own
								// counter raised, and the pass repeats.
								if (this.mDisoration.dGetMinGoing(num) < ock)
								{
									this.mDisoration.SetCountVerziehungsStepnPlusPlus(num);
									flag2 = true;
								}
							}
							if (!flag2)
							{
								flag2 = (this.mDisoration.dGetMinGoing() < ock);
							}
						}
					}
					num10 += 1L;
				}
				// Fallback when 10 passes did not succeed: up to 3 passes with a threshold of ock
				// / (1 + pass), i.e. 0.08, 0.04 and about 0.027. Each too-narrow region is forced
				// to that width with SetMindestStepnBreite before recomputing.
				if (flag2)
				{
					num10 = 0L;
					while (flag2 && num10 < 3L)
					{
						double num13 = ock / (1.0 + num10);
						for (num = 0; num < num11; num++)
						{
							if (this.mDisoration.dGetMinGoing(num) < num13)
							{
								this.mDisoration.SetMindestStepnBreite(num, num13);
							}
						}
						this.mDisoration.Init();
						for (num = 0; num < num11; num++)
						{
							this.mDisoration.Elements[num].StepDisoration();
						}
						if (this.mDisoration.SetDisoStepnRight())
						{
							for (num = 0; num < num11; num++)
							{
								this.mDisoration.dGetMinGoing(num);
							}
							double num15 = this.mDisoration.dGetMinGoing();
							// Stops once the narrowest going reaches the current threshold,
							// allowing 1e-8 for rounding.
							flag2 = (num15 < num13 - 1E-08);
						}
						else
						{
							flag2 = true;
						}
						num10++;
					}
				}
				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, "ComputeDivision", ex, LoggingType.Exception);
			}
			return false;
		}
		/// <summary>
		/// Returns the position of element in curve.Elements, compared with Equals, or the element
		/// count when it is absent.
		/// </summary>
		private int GetElementIndex(StairCurve curve, CurveBaseEle element)
		{
			int num = 0;
			foreach (object obj in curve.Elements)
			{
				if (((CurveBaseEle)obj).Equals(element))
				{
					break;
				}
				num++;
			}
			return num;
		}
		private void ClipBorderSpline(StairCurve StairsBorder, double distance)
		{
			Vector2List splineList = StairsBorder.CreateSpline(0.0, false);
			foreach (CurveBaseEle curveBaseEle in StairsBorder.Elements)
			{
				if (curveBaseEle.ClippSpline(splineList) != null)
				{
					Vector2 vector = new Vector2();
					Vector2 vector2 = new Vector2();
					if (curveBaseEle.GetPositionXY(curveBaseEle.StartX, ref vector))
					{
						curveBaseEle.GetPositionXY(curveBaseEle.EndX, ref vector2);
					}
				}
			}
		}
		/// <summary>
		/// Builds newel posts for one railing as solids. The left border is shifted by minus half
		/// the handrail width and the right by plus half, both filleted with radius 0.1, and the
		/// StaircaseDisoration is projected onto them. A newel goes at the start of the first
		/// element and at the end of the last. Railing counts as left only if it equals
		/// HandrailLeft; anything else is treated as right.
		/// </summary>
		internal SolidCollList CreateNewels(HandrailProperties Railing)
		{
			NcTree ncTree = new NcTree();
			double newelThickness = Railing.NewelThickness;
			double newelWidth = Railing.NewelWidth;
			double num = newelWidth / 2.0;
			bool flag;
			if (Railing.Equals(this.mProps.HandrailLeft))
			{
				flag = true;
			}
			else
			{
				flag = false;
			}
			double num2 = -Railing.NewelDisplacement;
			num2 -= Railing.NewelWidth / 2.0;
			SolidCollList solidCollList = new SolidCollList();
			double num3 = Railing.HandrailWidth / 2.0;
			StairCurve DistanceBorder = this.CreateHandrailCurve(-num3, 0.1, this.CurveBorderLeft);
			StairCurve StairsBorder = this.CreateHandrailCurve(num3, 0.1, this.CurveBorderRight);
			this.mDisoration.ProjectingTheDisorationEdgesToTheBorder(true, DistanceBorder, StairsBorder);
			StairCurve StairsBorder2;
			if (flag)
			{
				StairsBorder2 = DistanceBorder;
			}
			else
			{
				StairsBorder2 = StairsBorder;
			}
			// Heights along the chosen border; each element below cuts its own part out of this
			// spline.
			Vector2List splineList = StairsBorder2.CreateSpline(0.0, true);
			foreach (CurveBaseEle curveBaseEle in StairsBorder2.Elements)
			{
				Vector2List vector2List = curveBaseEle.ClippSpline(splineList);
				if (vector2List != null)
				{
					Vector2 vector = new Vector2();
					Vector2 vector2 = new Vector2();
					if (curveBaseEle.GetPositionXY(curveBaseEle.StartX, ref vector) && curveBaseEle.GetPositionXY(curveBaseEle.EndX, ref vector2))
					{
						// Same frame as GetBorderPoly: x becomes the distance from the element's
						// start, and the 2D (distance, height) plane is placed on the chord from
						// the element's start point to its end point.
						Matrix34 matrix = Matrix34.Translation(-curveBaseEle.StartX, 0.0, 0.0) * Matrix34.RotationX(0.0, -1.0) * Matrix34.FromTwoPoints(new Vector3(vector), new Vector3(vector2));
						// A fresh tree per element, so each element's solids come only from its
						// own newels.
						ncTree = new NcTree();
						NcNode ncNode = ncTree.Root.CreateLogicalNode("ELE");
						ncNode.TransformCoordinates(true, matrix);
						double num4 = 0.005;
						int num5 = vector2List.Count - 1;
						// Line taken from the first spline points with tolerance 0.005. Without it
						// no newel can be placed, and the solids gathered so far are returned.
						Line2 lineFromSpline = ab.UsefulFormulas.GetLineFromSpline(vector2List, 0, num4);
						if (lineFromSpline == null)
						{
							return solidCollList;
						}
						// Vertical line half a newel width past the element start; where it
						// crosses the spline line gives the newel's foot height.
						Line2 line = new Line2(new Vector2(curveBaseEle.StartX + num, 0.0), new Vector2(curveBaseEle.StartX + num, 1.0));
						Vector2 vector3 = new Vector2();
						Line2.IntersectLineResult intersectLineResult = lineFromSpline.IntersectLine(line, vector3);
						Vector2 size = new Vector2(newelThickness, newelWidth);
						Poly2 poly = StaircaseBase.CreatePolyCross(Railing.Newelform, size);
						// The post runs from StepThickness below the spline (0.2 lower for wooden
						// handrails) up to the handrail height (0.08 higher for wooden handrails).
						double num6 = -this.mProps.StepThickness;
						double num7 = Railing.HandrailHeight;
						if (Railing.WoodenHandrail)
						{
							num6 -= 0.2;
							num7 += 0.08;
						}
						int num8 = StairsBorder2.Elements.Count - 1;
						if (StairsBorder2.Elements[0].Equals(curveBaseEle))
						{
							if (lineFromSpline != null && intersectLineResult != Line2.IntersectLineResult.Outside)
							{
								Vector3List vector3List = new Vector3List();
								vector3List.Add(new Vector3(vector3.x, vector3.y + num6, 0.0));
								vector3List.Add(new Vector3(vector3.x, vector3.y + num7, 0.0));
								NcNode ncNode2 = ncNode.CreateBeamNode(false, "ARC1", vector3List, poly, this.mProps._idHandrold1);
								// Metal handrails only: the top is cut along the handrail slope
								// with offset -HandrailThickness, and a horizontal cut is placed
								// at StepHeight.
								if (!Railing.WoodenHandrail)
								{
									Vector3 normal = this.GetLineNormal(lineFromSpline, matrix);
									PlanePN planePN = new PlanePN(matrix.MultPoint(vector3List[1]), normal * -1.0);
									CncSaws.CNC_PlaceSaw(ncNode2, planePN.Point, planePN, null, -Railing.HandrailThickness, false);
									Vector3 point = new Vector3(0.0, 0.0, this.mProps.StepHeight);
									Vector3 normal2 = new Vector3(0.0, 0.0, 1.0);
									PlanePN planePN2 = new PlanePN(point, normal2);
									CncSaws.CNC_PlaceSaw(ncNode2, vector3List[0], planePN2, null, 0.0, false);
								}
							}
						}
						// The end newel sits half a newel width past EndX, or half a width before
						// it for wooden handrails, whose top is here back at the plain handrail
						// height. Its top cut is made for every handrail type; the flat cut at
						// StairHeight is made only for metal ones.
						if (StairsBorder2.Elements[num8].Equals(curveBaseEle))
						{
							double num9 = num;
							if (Railing.WoodenHandrail)
							{
								num7 -= 0.08;
								num9 = -num;
							}
							Line2 lineFromSpline2 = ab.UsefulFormulas.GetLineFromSpline(vector2List, num5, num4);
							if (lineFromSpline2 == null)
							{
								return solidCollList;
							}
							Line2 line2 = new Line2(new Vector2(curveBaseEle.EndX + num9, 0.0), new Vector2(curveBaseEle.EndX + num9, 1.0));
							if (lineFromSpline2 != null)
							{
								Vector2 vector4 = new Vector2();
								if (lineFromSpline2.IntersectLine(line2, vector4) != Line2.IntersectLineResult.Outside)
								{
									Vector3List vector3List2 = new Vector3List();
									vector3List2.Add(new Vector3(vector4.x, vector4.y + num6, 0.0));
									vector3List2.Add(new Vector3(vector4.x, vector4.y + num7, 0.0));
									NcNode ncNode3 = ncNode.CreateBeamNode(false, "ARC1", vector3List2, poly, this.mProps._idHandrold1);
									Vector3 normal3 = this.GetLineNormal(lineFromSpline2, matrix);
									PlanePN planePN3 = new PlanePN(matrix.MultPoint(vector3List2[1]), normal3 * -1.0);
									CncSaws.CNC_PlaceSaw(ncNode3, planePN3.Point, planePN3, null, -Railing.HandrailThickness, false);
									if (!Railing.WoodenHandrail)
									{
										Vector3 point2 = new Vector3(0.0, 0.0, this.mProps.StairHeight);
										Vector3 normal4 = new Vector3(0.0, 0.0, 1.0);
										PlanePN planePN4 = new PlanePN(point2, normal4);
										CncSaws.CNC_PlaceSaw(ncNode3, vector3List2[0], planePN4, null, 0.0, false);
									}
								}
							}
						}
						SolidObjCollection solidObjCollection = ncTree.CreateSolids(null);
						if (solidObjCollection != null)
						{
							foreach (object obj in solidObjCollection)
							{
								SolidObj solidObj = (SolidObj)obj;
								Solid cySolid = solidObj.mCySolid;
								solidCollList.Add(cySolid);
							}
						}
					}
				}
			}
			return solidCollList;
		}
		/// <summary>
		/// Rotates the 2D line direction a quarter turn counter-clockwise, (x, y) to (-y, x), and
		/// maps it into world space as a normal without renormalizing it.
		/// </summary>
		private Vector3 GetLineNormal(Line2 line2d, Matrix34 absTransformation)
		{
			Vector2 vector = line2d.p2 - line2d.p1;
			vector.Normalize();
			Vector3 vector2 = new Vector3(-vector.y, vector.x, 0.0);
			return absTransformation.MultNormalNotNormalize(vector2);
		}
		/// <summary>
		/// Accepts only HandrailLeft or HandrailRight and throws otherwise. It builds the same
		/// shifted borders as CreateNewels, then lays staves along the chosen border's spline.
		/// </summary>
		internal SolidCollList CreateStaves(HandrailProperties Railing)
		{
			bool flag = false;
			if (Railing.Equals(this.mProps.HandrailLeft))
			{
				flag = true;
			}
			else
			{
				if (!Railing.Equals(this.mProps.HandrailRight))
				{
					throw new BaseArgumentException(ResourceHelper.GetString("ErrCantCreateHandOrFoodrail"));
				}
				flag = false;
			}
			double num = Railing.HandrailWidth / 2.0;
			StairCurve stairCurve = null;
			StairCurve DistanceBorder = this.CreateHandrailCurve(-num, 0.1, this.CurveBorderLeft);
			StairCurve StairsBorder = this.CreateHandrailCurve(num, 0.1, this.CurveBorderRight);
			this.mDisoration.ProjectingTheDisorationEdgesToTheBorder(true, DistanceBorder, StairsBorder);
			if (flag)
			{
				stairCurve = DistanceBorder;
			}
			else
			{
				stairCurve = StairsBorder;
			}
			Vector2List splineList = stairCurve.CreateSpline(0.0, true);
			return this.CreateStaves(flag, Railing, stairCurve, splineList);
		}
		/// <summary>
		/// Places vertical staves along each straight element at least 0.12 long; arcs get none.
		/// Spacing leaves a full newel thickness at the curve's outer ends and half of it at
		/// joints. Example: one 1.5 element, newel 0.08, stave 0.02 gives 1.5 - 0.16 + 0.02 = 1.36,
		/// count int(1.36 / 0.14 + 1) = 10, spacing 0.136, and nine staves from 0.196 past StartX.
		/// Joints also get a stave at StartX or EndX.
		/// </summary>
		internal SolidCollList CreateStaves(bool Links, HandrailProperties Railing, StairCurve stairs, Vector2List HandrailSplineList)
		{
			NcTree ncTree = new NcTree();
			double handrailHeight = Railing.HandrailHeight;
			double foodrailHeight = Railing.FoodrailHeight;
			double num2 = foodrailHeight;
			// Staves fill the gap between foot rail and handrail. With a wooden handrail they run
			// the full handrail height from the spline, and num2, the lift added in the frame, is
			// 0.
			double num3 = handrailHeight - foodrailHeight;
			if (Railing.WoodenHandrail)
			{
				num3 = handrailHeight;
				num2 = 0.0;
			}
			SolidCollList solidCollList = new SolidCollList();
			foreach (CurveBaseEle curveBaseEle in stairs.Elements)
			{
				if (curveBaseEle is ab.LineCurveEle)
				{
					Vector2List vector2List = CurveBaseEle.ClippSpline(true, curveBaseEle.StartX, curveBaseEle.EndX, HandrailSplineList);
					if (vector2List != null)
					{
						Vector2 vector = new Vector2();
						Vector2 vector2 = new Vector2();
						if (curveBaseEle.GetPositionXY(curveBaseEle.StartX, ref vector) && curveBaseEle.GetPositionXY(curveBaseEle.EndX, ref vector2))
						{
							double num4 = curveBaseEle.EndX - curveBaseEle.StartX;
							double newelThickness = Railing.NewelThickness;
							double stavesThickness = Railing.StavesThickness;
							double stavesWidth = Railing.StavesWidth;
							double num5 = 0.12;
							if (!(num4 < num5))
							{
								double num6 = newelThickness;
								double num7 = newelThickness;
								if (stairs.Elements.IndexOf(curveBaseEle) > 0)
								{
									num6 *= 0.5;
								}
								if (stairs.Elements.IndexOf(curveBaseEle) < stairs.Elements.Count - 1)
								{
									num7 *= 0.5;
								}
								double num8 = num4 - (num6 + num7) + stavesThickness;
								int num9 = (int)(num8 / (num5 + stavesThickness) + 1.0);
								double num10 = num8 / (double)num9;
								// Written back into Railing for every element, so the last
								// straight element's spacing is the one that remains.
								Railing.StavesDistance = num10;
								Vector2List vector2List2 = new Vector2List();
								double num11 = curveBaseEle.StartX + num6 + num10 - stavesThickness;
								if (stairs.Elements.IndexOf(curveBaseEle) != 0)
								{
									vector2List2.Add(new Vector2(curveBaseEle.StartX, 0.0));
								}
								for (int i = 0; i < num9 - 1; i++)
								{
									vector2List2.Add(new Vector2(num11, 0.0));
									num11 += num10;
								}
								if (stairs.Elements.IndexOf(curveBaseEle) != stairs.Elements.Count - 1)
								{
									vector2List2.Add(new Vector2(curveBaseEle.EndX, 0.0));
								}
								double num12 = Railing.StavesDisplacement;
								if (!Links)
								{
									num12 = -num12;
								}
								double num13 = 0.0;
								Matrix34 matrix = Matrix34.Translation(-curveBaseEle.StartX, 0.0, num13) * Matrix34.RotationX(0.0, -1.0) * Matrix34.FromTwoPoints(new Vector3(vector), new Vector3(vector2)) * Matrix34.Translation(0.0, 0.0, num2);
								NcNode ncNode = ncTree.Root.CreateLogicalNode("ELE");
								ncNode.TransformCoordinates(true, matrix);
								Vector2 size = new Vector2(stavesThickness, stavesWidth);
								Poly2 poly = StaircaseBase.CreatePolyCross(Railing.Stavesform, size);
								int num14 = vector2List.Count - 1;
								// For each spline segment, every stave x inside it (bounds
								// included) gets a beam from the spline crossing up by num3. The
								// top is cut along the segment slope with offset
								// -HandrailThickness; for metal handrails the bottom is cut with
								// offset -FoodrailThickness.
								for (int j = 0; j < num14; j++)
								{
									int num15 = j + 1;
									if (num15 <= num14)
									{
										Line2 line = new Line2(new Vector2(vector2List[j].x, vector2List[j].y), new Vector2(vector2List[num15].x, vector2List[num15].y));
										foreach (Vector2 vector3 in vector2List2)
										{
											if (vector3.x >= line.p1.x && vector3.x <= line.p2.x)
											{
												Line2 aline = new Line2(vector3.x, 0.0, vector3.x, 1.0);
												Vector2 vector4 = new Vector2();
												Line2.IntersectLineResult intersectLineResult = aline.IntersectLine(line, vector4);
												if (intersectLineResult != Line2.IntersectLineResult.Outside)
												{
													double num17 = -Railing.FoodrailThickness;
													double num18 = -Railing.HandrailThickness;
													Vector3List vector3List = new Vector3List();
													vector3List.Add(new Vector3(vector4.x, vector4.y, 0.0));
													vector3List.Add(new Vector3(vector4.x, vector4.y + num3, 0.0));
													NcNode ncNode2 = ncNode.CreateBeamNode(false, "ARC1", vector3List, poly, this.mProps._idHandrold1);
													Vector3 normal = this.GetLineNormal(line, matrix);
													PlanePN planePN = new PlanePN(matrix.MultPoint(vector3List[0]), normal);
													PlanePN planePN2 = new PlanePN(matrix.MultPoint(vector3List[1]), normal * -1.0);
													if (!Railing.WoodenHandrail)
													{
														CncSaws.CNC_PlaceSaw(ncNode2, planePN.Point, planePN, null, num17, false);
													}
													CncSaws.CNC_PlaceSaw(ncNode2, planePN2.Point, planePN2, null, num18, false);
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
			SolidObjCollection solidObjCollection = ncTree.CreateSolids(null);
			if (solidObjCollection != null)
			{
				foreach (object obj in solidObjCollection)
				{
					SolidObj solidObj = (SolidObj)obj;
					Solid cySolid = solidObj.mCySolid;
					solidCollList.Add(cySolid);
				}
			}
			return solidCollList;
		}
		/// <summary>
		/// Cross-section for newels and staves. size holds full width and thickness, halved into
		/// the half-extents CreateRoundedRectangle expects. The round form uses 8 segments per half
		/// turn; any other form gives a plain rectangle.
		/// </summary>
		public static Poly2 CreatePolyCross(eNewelNStaves form, Vector2 size)
		{
			Poly2 poly = new Poly2();
			size /= 2.0;
			if (form == eNewelNStaves.elnsRound)
			{
				poly = StaircaseBase.CreateRoundedRectangle(size.x, size.y, 8L);
			}
			else
			{
				poly = StaircaseBase.CreateRoundedRectangle(size.x, size.y, 0L);
			}
			poly.Closed = true;
			return poly;
		}
		/// <summary>
		/// Cross-section for hand and foot rails. None leaves an empty closed polygon, Type02 is
		/// rounded with 16 segments per half turn, Type03 is a fixed profile that ignores size, and
		/// Type01 or any unknown value gives a rectangle.
		/// </summary>
		public static Poly2 CreatePolyCross(eRailform form, Vector2 size)
		{
			Poly2 poly = new Poly2();
			size /= 2.0;
			switch (form)
			{
			case eRailform.None:
				break;
			case eRailform.Type02:
				poly = StaircaseBase.CreateRoundedRectangle(size.x, size.y, 16L);
				break;
			case eRailform.Type03:
				poly = StaircaseBase.CreateProfileType03();
				break;
			case eRailform.Type01:
			default:
				poly = StaircaseBase.CreateRoundedRectangle(size.x, size.y, 0L);
				break;
			}
			poly.Closed = true;
			return poly;
		}
		/// <summary>
		/// Fixed nine-point profile in absolute coordinates, at most 0.06 wide and spanning -0.035
		/// to 0.055 in y.
		/// </summary>
		private static Poly2 CreateProfileType03()
		{
			Poly2 poly = new Poly2();
			poly.Points.Add(new Vector2(0.02, 0.0));
			poly.Points.Add(new Vector2(0.03, 0.04));
			poly.Points.Add(new Vector2(0.02, 0.05));
			poly.Points.Add(new Vector2(0.0, 0.055));
			poly.Points.Add(new Vector2(-0.02, 0.05));
			poly.Points.Add(new Vector2(-0.03, 0.04));
			poly.Points.Add(new Vector2(-0.02, 0.0));
			poly.Points.Add(new Vector2(-0.02, -0.035));
			poly.Points.Add(new Vector2(0.02, -0.035));
			return poly;
		}
		/// <summary>
		/// Polygon centred on the origin with half-extents width and height; null if either is
		/// under 1e-8. maxGons of 0 or less gives four corners counter-clockwise from (-width,
		/// -height). Equal sides give a circle of 2 * maxGons points. Otherwise the shorter
		/// half-extent is the radius of two semicircular ends with maxGons - 1 inner points each.
		/// Example: width 0.04, height 0.02, maxGons 8 gives caps around x = +/-0.02 and 18 points.
		/// </summary>
		internal static Poly2 CreateRoundedRectangle(double width, double height, long maxGons)
		{
			Poly2 poly = new Poly2();
			if (Math.Abs(width) < 1E-08)
			{
				return null;
			}
			if (Math.Abs(height) < 1E-08)
			{
				return null;
			}
			if (maxGons <= 0L)
			{
				poly.Points.Add(new Vector2(-width, -height));
				poly.Points.Add(new Vector2(width, -height));
				poly.Points.Add(new Vector2(width, height));
				poly.Points.Add(new Vector2(-width, height));
			}
			else if (Math.Abs(width - height) < 1E-08)
			{
				long num = 2L * maxGons;
				double num2 = 3.141592653589793 / (double)maxGons;
				double num3 = width;
				double num4 = 0.0;
				for (int i = 0; i < (int)num; i++)
				{
					poly.Points.Add(new Vector2(num3 * Math.Cos(num4), num3 * Math.Sin(num4)));
					num4 += num2;
				}
			}
			else if (width > height)
			{
				// Wide case: caps of radius height centred at x = +/-(width - height). The right
				// cap is traced from bottom to top, the left cap from top to bottom.
				double num5 = 3.141592653589793 / (double)maxGons;
				double num6 = height;
				double num7 = -1.5707963267948966 + num5;
				double num8 = width - num6;
				poly.Points.Add(new Vector2(num8, -height));
				for (int j = 1; j < (int)maxGons; j++)
				{
					poly.Points.Add(new Vector2(num8 + num6 * Math.Cos(num7), num6 * Math.Sin(num7)));
					num7 += num5;
				}
				poly.Points.Add(new Vector2(num8, height));
				poly.Points.Add(new Vector2(-num8, height));
				num7 = 1.5707963267948966 + num5;
				for (int k = 1; k < (int)maxGons; k++)
				{
					poly.Points.Add(new Vector2(-num8 + num6 * Math.Cos(num7), num6 * Math.Sin(num7)));
					num7 += num5;
				}
				poly.Points.Add(new Vector2(-num8, -height));
			}
			else
			{
				// Tall case: caps of radius width centred at y = +/-(height - width), traced right
				// to left over the top and left to right under the bottom.
				double num9 = 3.141592653589793 / (double)maxGons;
				double num10 = width;
				double num11 = num9;
				double num12 = height - num10;
				for (int l = 1; l < (int)maxGons; l++)
				{
					poly.Points.Add(new Vector2(num10 * Math.Cos(num11), num12 + num10 * Math.Sin(num11)));
					num11 += num9;
				}
				poly.Points.Add(new Vector2(-width, num12));
				poly.Points.Add(new Vector2(-width, -num12));
				num11 = 3.141592653589793 + num9;
				for (int m = 1; m < (int)maxGons; m++)
				{
					poly.Points.Add(new Vector2(num10 * Math.Cos(num11), -num12 + num10 * Math.Sin(num11)));
					num11 += num9;
				}
				poly.Points.Add(new Vector2(width, -num12));
			}
			return poly;
		}
		/// <summary>
		/// Builds a hand rail (topRailing) or foot rail as beam solids along one side's shifted
		/// border, lifted by addHeight. The spline is offset by plus half the hand rail thickness
		/// or minus half the foot rail thickness. Any failure is rethrown as the single
		/// BaseArgumentException for hand or foot rails.
		/// </summary>
		internal SolidCollList CreateRail(HandrailProperties Railing, bool topRailing, double addHeight)
		{
			try
			{
				double num = Railing.HandrailWidth / 2.0;
				StairCurve distanceBorder = this.CreateHandrailCurve(-num, 0.1, this.CurveBorderLeft);
				StairCurve stairsBorder = this.CreateHandrailCurve(num, 0.1, this.CurveBorderRight);
				this.mDisoration.ProjectingTheDisorationEdgesToTheBorder(true, distanceBorder, stairsBorder);
				StairCurve stairCurve;
				// Anything other than the HandrailLeft instance takes the right-hand curve.
				if (Railing == this.mProps.HandrailLeft)
				{
					stairCurve = distanceBorder;
				}
				else
				{
					stairCurve = stairsBorder;
				}
				SolidCollList solidCollList = new SolidCollList();
				NcTree ncTree = new NcTree();
				Vector2List splineList;
				Vector2 size;
				eRailform eRailform;
				if (topRailing)
				{
					size = new Vector2(Railing.HandrailWidth, Railing.HandrailThickness);
					eRailform = Railing.Handrailform;
					splineList = stairCurve.CreateSpline(0.5 * Railing.HandrailThickness, true);
				}
				else
				{
					size = new Vector2(Railing.FoodrailWidth, Railing.FoodrailThickness);
					eRailform = Railing.Foodrailform;
					splineList = stairCurve.CreateSpline(-0.5 * Railing.FoodrailThickness, true);
				}
				Poly2 poly = StaircaseBase.CreatePolyCross(eRailform, size);
				Vector3List vector3List = new Vector3List();
				Vector3List vector3List2 = new Vector3List();
				Vector3List vector3List3 = new Vector3List();
				// With fewer than three elements, all points go into one main beam. Otherwise the
				// first element is split at its middle and its first half goes to a start beam;
				// the last element likewise gives its second half to an end beam, and everything
				// between forms the main beam. The first point of each later piece is dropped
				// because it repeats the previous piece's last point.
				int last = stairCurve.Elements.Count - 1;
				for (int i = 0; i < stairCurve.Elements.Count; i++)
				{
					CurveBaseEle curveBaseEle = stairCurve.Elements[i];
					Vector2List vector2List = curveBaseEle.CreateRailSplineParts(splineList);
					if (vector2List != null)
					{
						if (last < 2)
						{
							Vector3List value = curveBaseEle.CreatePointList(vector2List);
							if (i > 0 && value.Count > 0)
							{
								value.RemoveAt(0);
							}
							vector3List.AddRange(value);
						}
						else if (i == 0)
						{
							double num2 = curveBaseEle.StartX + 0.5 * curveBaseEle.GetElemLenght();
							Vector2List vector2List2 = CurveBaseEle.ClippSpline(curveBaseEle.StartX, num2, splineList);
							Vector2List vector2List3 = CurveBaseEle.ClippSpline(num2, curveBaseEle.EndX, splineList);
							vector3List2.AddRange(curveBaseEle.CreatePointList(vector2List2));
							vector3List.AddRange(curveBaseEle.CreatePointList(vector2List3));
						}
						else if (i == last)
						{
							double num3 = curveBaseEle.StartX + 0.5 * curveBaseEle.GetElemLenght();
							Vector2List vector2List4 = CurveBaseEle.ClippSpline(curveBaseEle.StartX, num3, splineList);
							Vector2List vector2List5 = CurveBaseEle.ClippSpline(num3, curveBaseEle.EndX, splineList);
							Vector3List value2 = curveBaseEle.CreatePointList(vector2List4);
							if (value2.Count > 0)
							{
								value2.RemoveAt(0);
							}
							vector3List.AddRange(value2);
							vector3List3.AddRange(curveBaseEle.CreatePointList(vector2List5));
						}
						else
						{
							Vector3List value3 = curveBaseEle.CreatePointList(vector2List);
							if (value3.Count > 0)
							{
								value3.RemoveAt(0);
							}
							vector3List.AddRange(value3);
						}
					}
				}
				NcNode ncNode = null;
				NcNode ncNode2 = null;
				if (vector3List.Count > 1)
				{
					Vector3 vector = vector3List[0];
					Vector3 vector2 = vector3List[vector3List.Count - 1];
					RayXYZ guideLine = new RayXYZ(vector.x, vector.y, vector2.x - vector.x, vector2.y - vector.y);
					// The main beam serves as both cut target until a start or end beam exists;
					// after that, ncNode and ncNode2 point to those instead.
					ncNode = (ncNode2 = ncTree.Root.CreateBeamNode(true, "ARC2", guideLine, vector3List, poly, this.mProps._idIronPlus));
				}
				if (vector3List2.Count > 1)
				{
					Vector3 vector3 = vector3List2[0];
					Vector3 vector4 = vector3List2[vector3List2.Count - 1];
					RayXYZ guideLine2 = new RayXYZ(vector3.x, vector3.y, vector4.x - vector3.x, vector4.y - vector3.y);
					ncNode = ncTree.Root.CreateBeamNode(true, "ARC1", guideLine2, vector3List2, poly, this.mProps._idIronPlus);
				}
				if (vector3List3.Count > 1)
				{
					Vector3 vector5 = vector3List3[0];
					Vector3 vector6 = vector3List3[vector3List3.Count - 1];
					RayXYZ guideLine3 = new RayXYZ(vector5.x, vector5.y, vector6.x - vector5.x, vector6.y - vector5.y);
					ncNode2 = ncTree.Root.CreateBeamNode(true, "ARC3", guideLine3, vector3List3, poly, this.mProps._idIronPlus);
				}
				// Saw offsets at start and end: wooden hand rail -NewelWidth/2 and 0.01; wooden
				// foot rail 0.01 and 0.01; metal hand rail 0.01 and 0.01 + NewelWidth; metal foot
				// rail -NewelWidth/2 and +NewelWidth/2.
				double num4 = 0.01;
				double num5 = 0.01;
				if (Railing.WoodenHandrail)
				{
					if (topRailing)
					{
						num4 = -(Railing.NewelWidth / 2.0);
						num5 = 0.01;
					}
				}
				else
				{
					if (topRailing)
					{
						num4 = 0.01;
						num5 = 0.01 + Railing.NewelWidth;
					}
					else
					{
						num4 = -(Railing.NewelWidth / 2.0);
						num5 = Railing.NewelWidth / 2.0;
					}
				}
				// The start cut plane passes through the first input point, facing along the first
				// segment. The end cut plane passes through the last point, facing back along the
				// last segment.
				Vector3 vector7 = this.mProps.InputPolygon[0];
				Vector3 vector8 = this.mProps.InputPolygon[1];
				PlanePN point = new PlanePN(vector7, Vector3.Normalize(vector8 - vector7));
				CncSaws.CNC_PlaceSaw(ncNode, point.Point, point, null, num4, false);
				int num7 = this.mProps.InputPolygon.PointCount - 1;
				vector7 = this.mProps.InputPolygon[num7];
				vector8 = this.mProps.InputPolygon[num7 - 1];
				PlanePN point2 = new PlanePN(vector7, Vector3.Normalize(vector8 - vector7));
				CncSaws.CNC_PlaceSaw(ncNode2, point2.Point, point2, null, num5, false);
				SolidObjCollection solidObjCollection = ncTree.CreateSolids(null);
				if (solidObjCollection != null)
				{
					foreach (object obj in solidObjCollection)
					{
						SolidObj solidObj = (SolidObj)obj;
						Solid cySolid = solidObj.mCySolid;
						cySolid.Translate(0.0, 0.0, addHeight);
						solidCollList.Add(cySolid);
					}
				}
				return solidCollList;
			}
			catch
			{
				throw new BaseArgumentException(ResourceHelper.GetString("ErrCantCreateHandOrFoodrail"));
			}
		}
		/// <summary>
		/// Offsets a polyline by Distance in XY, dropping z. Each segment longer than 0.0001 is
		/// moved parallel by -Distance, neighbours are joined at their intersection, and the first
		/// start and last end points are kept. With a non-zero distance, |Distance * tan(angle)|
		/// must not exceed the first or last segment unless that angle is 0 or 90 degrees. Example:
		/// Distance 0.5 at 45 degrees needs a first segment of at least 0.5. Errors are logged and
		/// give null.
		/// </summary>
		private Poly2 GetPolygonInDistanceTo(Poly3 poly3d, double Distance)
		{
			try
			{
				Line2List line2List = new Line2List(poly3d.Points.Count + 1);
				for (int i = 1; i < poly3d.Points.Count; i++)
				{
					Vector3 vector = poly3d.Points[i - 1];
					Vector3 vector2 = poly3d.Points[i];
					Line2 line2 = new Line2(vector.x, vector.y, vector2.x, vector2.y);
					if (line2.Length > 0.0001)
					{
						ab.UsefulFormulas.MoveParallel(line2, -Distance);
						line2List.Add(line2);
					}
				}
				Vector2List vector2List = new Vector2List();
				for (int j = 0; j < line2List.Count; j++)
				{
					if (j == 0)
					{
						vector2List.Add(line2List[0].p1.Clone() as Vector2);
					}
					else
					{
						Vector2 vector3 = new Vector2();
						// A pair whose intersection comes back as Outside adds no corner point.
						if (line2List[j - 1].IntersectLine(line2List[j], vector3) != Line2.IntersectLineResult.Outside)
						{
							vector2List.Add(vector3);
						}
					}
					// After the last line, its end point is added unless the last corner already
					// lies within 0.0001 of it.
					if (j == line2List.Count - 1 && vector2List[vector2List.Count - 1].GetDistanceTo(line2List[j].p2) > 0.0001)
					{
						vector2List.Add(line2List[j].p2.Clone() as Vector2);
					}
				}
				if (Math.Abs(Distance) > 1E-05)
				{
					if (Math.Abs(this.mProps.AngleOnStarting) > 0.0017 && Math.Abs(this.mProps.AngleOnStarting - 90.0) > 0.0017)
					{
						double num = -Distance * Util.Tan(Util.DegreesToRadians(this.mProps.AngleOnStarting));
						double distanceTo = vector2List[0].GetDistanceTo(vector2List[1]);
						if (Math.Abs(num) > distanceTo)
						{
							throw new BaseArgumentException(ResourceHelper.GetString("AngleOnStartingIsOver"));
						}
					}
					if (Math.Abs(this.mProps.AngleOnEnd) > 0.0017 && Math.Abs(this.mProps.AngleOnEnd - 90.0) > 0.0017)
					{
						double num2 = -Distance * Util.Tan(Util.DegreesToRadians(this.mProps.AngleOnEnd));
						int index = vector2List.Count - 1;
						double distanceTo2 = vector2List[index].GetDistanceTo(vector2List[index - 1]);
						if (Math.Abs(num2) > distanceTo2)
						{
							throw new BaseArgumentException(ResourceHelper.GetString("AngleOnEndIsOver"));
						}
					}
				}
				return new Poly2(vector2List);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "GetPolygonInDistanceTo", ex, LoggingType.Exception);
			}
			return null;
		}
		/// <summary>
		/// Border curve: the input polygon offset by distance and cleaned with a 0.02 tolerance,
		/// with one straight element per remaining segment and no arcs. Needs at least two input
		/// points; returns true if at least one line was set.
		/// </summary>
		public bool CreateBorderCurve(double distance, out StairCurve curve)
		{
			curve = null;
			if ((this.mProps.InputPolygon == null) || (this.mProps.InputPolygon.Points.Count < 2))
			{
				return false;
			}
			curve = new StairCurve();
			Poly2 poly = this.GetPolygonInDistanceTo(this.mProps.InputPolygon, distance);
			if (poly == null)
			{
				return false;
			}
			Vector2List vector2List = ab.UsefulFormulas.PolyCleanUp(2, poly.Points, 0.02);
			if (vector2List == null)
			{
				return false;
			}
			Line2DlCollection bezierLines = new Line2DlCollection();
			for (int i = 1; i < vector2List.Count; i++)
			{
				Line2Dl bezierLine = new Line2Dl(vector2List[i - 1], vector2List[i]);
				bezierLines.Add(bezierLine);
			}
			if (curve.InitElements(bezierLines.Count))
			{
				int num = 0;
				for (int j = 0; j < bezierLines.Count; j++)
				{
					if (curve.SetLine(j, bezierLines[j]))
					{
						num++;
					}
				}
				return num > 0;
			}
			return false;
		}
		/// <summary>
		/// Samples StairsBorder's points, offsets them by DistanceBorder, and rebuilds a curve of
		/// lines with a fillet arc at each corner, sized by GetFilletRadius from Radius. A corner
		/// whose fillet fails gets radius 0. Self-crossing lines throw; that and any other error
		/// return null.
		/// </summary>
		public StairCurve CreateHandrailCurve(double DistanceBorder, double Radius, StairCurve StairsBorder)
		{
			try
			{
				StairCurve stairCurve = new StairCurve();
				Vector2 v = new Vector2();
				Poly3 poly3d = new Poly3();
				int num = 0;
				while (StairsBorder.NextPoint(ref v))
				{
					poly3d.Points.Add(new Vector3(v.x, v.y, 0.0));
					num++;
				}
				Poly2 poly = this.GetPolygonInDistanceTo(poly3d, DistanceBorder);
				if (poly == null)
				{
					return null;
				}
				Vector2List vector2List = ab.UsefulFormulas.PolyCleanUp(2, poly.Points, 1E-08);
				if (vector2List == null)
				{
					return null;
				}
				Line2DlCollection bezierLines = new Line2DlCollection();
				for (int i = 1; i < vector2List.Count; i++)
				{
					Line2Dl bezierLine = new Line2Dl(vector2List[i - 1], vector2List[i]);
					bezierLines.Add(bezierLine);
				}
				if (StairCurve.HasCollisions(bezierLines))
				{
					throw new BaseArgumentException(ResourceHelper.GetString("ErrStairCurveCrossing"));
				}
				stairCurve.Distance = DistanceBorder;
				double[] array = new double[bezierLines.Count];
				for (int j = 0; j < bezierLines.Count - 1; j++)
				{
					array[j] = StairCurve.GetFilletRadius(Radius, bezierLines[j], bezierLines[j + 1]);
				}
				for (int k = 0; k < bezierLines.Count - 1; k++)
				{
					if (!stairCurve.FilletLines(array[k], bezierLines[k], bezierLines[k + 1]))
					{
						array[k] = 0.0;
					}
				}
				// Room for n lines and the arcs between them; indices advance only when SetLine or
				// SetArc accepts an element.
				if (stairCurve.InitElements(2 * bezierLines.Count + 1))
				{
					int num2 = 0;
					if (stairCurve.SetLine(num2, bezierLines[0]))
					{
						num2++;
					}
					for (int l = 1; l < bezierLines.Count; l++)
					{
						if (stairCurve.SetArc(num2, array[l - 1], bezierLines[l - 1], bezierLines[l]))
						{
							num2++;
						}
						if (stairCurve.SetLine(num2, bezierLines[l]))
						{
							num2++;
						}
					}
				}
				return stairCurve;
			}
			catch
			{
			}
			return null;
		}
		/// <summary>
		/// Builds a walking curve at Distance from StairsBorder, offset and cleaned as for
		/// handrails. It adds a start element at AngleOnStarting, an inner element at each corner,
		/// an end element at AngleOnEnd, connecting lines between consecutive ones, and arcs
		/// between connecting lines; LinkElements then joins them. Width is stored signed. Empty or
		/// self-crossing offsets, any failed element and any exception return false.
		/// </summary>
		private bool CreateWalkingCurve(double Distance, double Width, StairCurve StairsBorder, out StairCurve RSE)
		{
			RSE = null;
			try
			{
				RSE = new StairCurve();
				Vector2 v = new Vector2();
				Poly3 poly3d = new Poly3();
				int num = 0;
				while (StairsBorder.NextPoint(ref v))
				{
					poly3d.Points.Add(new Vector3(v.x, v.y, 0.0));
					num++;
				}
				Poly2 poly = this.GetPolygonInDistanceTo(poly3d, Distance);
				if (poly == null)
				{
					return false;
				}
				Vector2List vector2List = ab.UsefulFormulas.PolyCleanUp(2, poly.Points, 1E-08);
				if (vector2List == null)
				{
					return false;
				}
				Line2DlCollection bezierLines = new Line2DlCollection();
				for (int i = 1; i < vector2List.Count; i++)
				{
					Line2Dl bezierLine = new Line2Dl(vector2List[i - 1], vector2List[i]);
					bezierLines.Add(bezierLine);
				}
				if (bezierLines.Count <= 0)
				{
					return false;
				}
				if (StairCurve.HasCollisions(bezierLines))
				{
					return false;
				}
				CurveBaseEle arcElement = null;
				CurveBaseEleCollection arcElementColl = new CurveBaseEleCollection();
				RSE.Distance = Distance;
				RSE.Width = Width;
				if (RSE.StartElement(this.mProps.AngleOnStarting, bezierLines[0], out arcElement))
				{
					arcElementColl.Add(arcElement);
				}
				else
				{
					return false;
				}
				for (int j = 0; j < bezierLines.Count - 1; j++)
				{
					if (RSE.InnerElement(bezierLines[j], bezierLines[j + 1], out arcElement))
					{
						arcElementColl.Add(arcElement);
					}
					else
					{
						return false;
					}
				}
				if (RSE.EndElement(this.mProps.AngleOnEnd, bezierLines[bezierLines.Count - 1], out arcElement))
				{
					arcElementColl.Add(arcElement);
				}
				else
				{
					return false;
				}
				Line2DlCollection connectLines = new Line2DlCollection();
				for (int k = 1; k < arcElementColl.Count; k++)
				{
					Line2Dl bezierLine2 = null;
					ab.ArcCurveEle startLine = arcElementColl[k - 1] as ab.ArcCurveEle;
					ab.ArcCurveEle endLine = arcElementColl[k] as ab.ArcCurveEle;
					if (RSE.ConnectLines(startLine, endLine, out bezierLine2))
					{
						connectLines.Add(bezierLine2);
					}
				}
				if (RSE.InitElements(2 * bezierLines.Count + 1))
				{
					int num2 = 0;
					if (RSE.StartElement(this.mProps.AngleOnStarting, (ab.ArcCurveEle)arcElementColl[0]))
					{
						num2++;
					}
					if (RSE.SetLine(num2, connectLines[0]))
					{
						num2++;
					}
					for (int l = 0; l < connectLines.Count - 1; l++)
					{
						Line2Dl bezierLine3 = connectLines[l];
						Line2Dl bezierLine4 = connectLines[l + 1];
						// Two active connecting lines get an arc directly between them. Otherwise
						// the plain offset lines stand in for inactive ones and are filleted
						// first.
						if (bezierLine3.mActive && bezierLine4.mActive)
						{
							if (RSE.SetArc(num2, connectLines[l], connectLines[l + 1]))
							{
								num2++;
							}
						}
						else
						{
							Line2Dl aLine = new Line2Dl(bezierLines[l]);
							Line2Dl aLine2 = new Line2Dl(bezierLines[l + 1]);
							if (bezierLine3.mActive)
							{
								aLine = new Line2Dl(connectLines[l]);
							}
							if (bezierLine4.mActive)
							{
								aLine2 = new Line2Dl(connectLines[l + 1]);
							}
							if (RSE.FilletLines(aLine, aLine2) && RSE.SetArc(num2, aLine, aLine2))
							{
								num2++;
							}
						}
						if (RSE.SetLine(num2, connectLines[l + 1]))
						{
							num2++;
						}
					}
					int count = arcElementColl.Count;
					if (RSE.EndElement(num2, this.mProps.AngleOnEnd, arcElementColl[count - 1] as ab.ArcCurveEle))
					{
						num2++;
					}
				}
				RSE.LinkElements();
				return true;
			}
			catch
			{
			}
			return false;
		}
		/// <summary> Return the distance of left border of the staircase from the center
		///    line in meters.</summary>
		/// <value> Return the distance of left border of the staircase from the center
		///    line in meters.</value>
		public double BorderDistanceLeft
		{
			get
			{
				return this.mBorderDistanceLeft;
			}
		}
		/// <summary> Return the distance of right border of the staircase from the center
		///    line in meters.</summary>
		/// <value> Return the distance of right border of the staircase from the center
		///    line in meters.</value>
		public double BorderDistanceRight
		{
			get
			{
				return this.mBorderDistanceRight;
			}
		}
		/// <summary> Return the distance from the offset line of the contour
		///    to the walking line of the staircase in meters.</summary>
		/// <value> Return the distance from the offset line of the contour
		///    to the walking line of the staircase in meters.</value>
		public double XOffset
		{
			get
			{
				return this.mXOffset;
			}
		}
		/// <summary>
		/// Checks that the stair can end at the input polygon's last point. The other points are
		/// offset by Distance and the last point is appended unshifted. The last segment must turn
		/// no more than 120 degrees from the previous one (dot product at least -0.5). It must also
		/// keep a cross line at its end clear of the previous segment when the turn exceeds 90
		/// degrees, and must not cross any earlier segment. Fewer than three input points pass.
		/// </summary>
		private bool TestLastPoint(double Distance)
		{
			Poly3 poly3d = new Poly3();
			int pointCount = this.mProps.InputPolygon.Points.Count;
			for (int i = 0; i < pointCount - 1; i++)
			{
				poly3d.Points.Add(this.mProps.InputPolygon.Points[i].Clone() as Vector3);
			}
			if (poly3d.Points.Count < 2)
			{
				return true;
			}
			Poly2 poly = this.GetPolygonInDistanceTo(poly3d, Distance);
			if (poly == null)
			{
				return false;
			}
			poly.Points.Add(new Vector2(this.mProps.InputPolygon.Points[pointCount - 1]));
			int count = poly.Points.Count;
			Vector2 vector2 = poly.Points[count - 3];
			Vector2 vector3 = poly.Points[count - 2];
			Vector2 vector4 = poly.Points[count - 1];
			Vector2 vector5 = vector3 - vector2;
			Vector2 vector6 = vector4 - vector3;
			vector5.Normalize();
			vector6.Normalize();
			double num = vector5.x * vector6.x + vector5.y * vector6.y;
			if (num < -0.5)
			{
				return false;
			}
			double num2 = this.mProps.StairWidth * 0.5;
			Vector2 vector7 = new Vector2(-vector6.y, vector6.x);
			Vector2 p = vector4 + vector7 * num2;
			Vector2 p2 = vector4 - vector7 * num2;
			// For turns beyond 90 degrees, both ends of a StairWidth-long cross line centred on
			// the end point are taken into the previous segment's frame. Either end with positive
			// x and y below half the width fails the test.
			if (num < -0.0001)
			{
				Matrix34 matrix = Matrix34.FromTwoPointsInvers(new Vector3(vector3), new Vector3(vector2));
				Vector2 vector8 = matrix.MultPointUV(p.x, p.y, 0.0);
				Vector2 vector9 = matrix.MultPointUV(p2.x, p2.y, 0.0);
				if (vector8.x > 0.0 && vector8.y < num2)
				{
					return false;
				}
				if (vector9.x > 0.0 && vector9.y < num2)
				{
					return false;
				}
			}
			Vector2 vector10 = new Vector2();
			Line2 aline = new Line2(vector3, vector4);
			for (int i = 0; i < poly.Points.Count - 3; i++)
			{
				Line2 line = new Line2(poly.Points[i], poly.Points[i + 1]);
				if (line.IntersectLine(aline, 0.0, vector10) == Line2.IntersectLineResult.SegmentsIntersect)
				{
					return false;
				}
			}
			return true;
		}
		public bool CreateCurves(bool withWalklinie, bool withDistoration)
		{
			return this.CreateCurves(withWalklinie, withDistoration, false);
		}
		/// <summary>
		/// Rebuilds all curves from mProps. The walking-line margin is 0.025 for widths over 0.79
		/// and width / 32 otherwise (0.64 gives 0.02). The walking line sits half a width from the
		/// base border, and the left and right walking lines one margin and width minus margin from
		/// it. The border with fewer elements is the base, with signs flipped when it is the right
		/// one. testLastPoint adds TestLastPoint at the walking line's offset from the polygon.
		/// Exceptions return false.
		/// </summary>
		public bool CreateCurves(bool withWalklinie, bool withDistoration, bool testLastPoint)
		{
			try
			{
				this.mBorderDistanceLeft = (this.mBorderDistanceRight = 0.0);
				double num = 0.0;
				double num2 = 0.0;
				double num3 = 0.0;
				double num4 = 0.0;
				double num5 = this.mProps.StairWidth;
				double num6 = 0.0;
				if (num5 > 0.79)
				{
					num6 = 0.025;
				}
				else
				{
					num6 = num5 / 32.0;
				}
				switch (this.mProps.InputMode)
				{
				case eStairSide.Center:
					this.mBorderDistanceLeft = num5 / 2.0;
					num = 0.0;
					this.mBorderDistanceRight = -num5 / 2.0;
					num2 = -num6;
					num4 = -num5 / 2.0;
					num3 = -(num5 - num6);
					break;
				case eStairSide.Right:
					this.mBorderDistanceLeft = num5;
					num = num5 / 2.0;
					this.mBorderDistanceRight = 0.0;
					num2 = -num6;
					num4 = -num5 / 2.0;
					num3 = -(num5 - num6);
					break;
				case eStairSide.Left:
				default:
					this.mBorderDistanceLeft = 0.0;
					num = -num5 / 2.0;
					this.mBorderDistanceRight = -num5;
					num2 = -num6;
					num4 = -num5 / 2.0;
					num3 = -(num5 - num6);
					break;
				}
				if (!this.CreateBorderCurve(this.mBorderDistanceLeft, out this.mCurveBorderLeft))
				{
					return false;
				}
				if (!this.CreateBorderCurve(this.mBorderDistanceRight, out this.mCurveBorderRight))
				{
					return false;
				}
				if (testLastPoint && !this.TestLastPoint(num))
				{
					return false;
				}
				double num7 = 1E+99;
				foreach (CurveBaseEle curveBaseEle in this.mCurveBorderLeft.Elements)
				{
					num7 = Util.Min(num7, curveBaseEle.GetElemLenght());
				}
				foreach (CurveBaseEle curveBaseEle2 in this.mCurveBorderRight.Elements)
				{
					num7 = Util.Min(num7, curveBaseEle2.GetElemLenght());
				}
				if (this.mCurveBorderRight.Elements.Count < this.mCurveBorderLeft.Elements.Count)
				{
					if (withWalklinie && !this.CreateWalkingCurve(-num4, num5, this.mCurveBorderRight, out this.mCurveWalkingLine))
					{
						return false;
					}
					if (withDistoration)
					{
						if (!this.CreateWalkingCurve(-num2, num5, this.mCurveBorderRight, out this.mCurveWalkingLineRight))
						{
							return false;
						}
						if (!this.CreateWalkingCurve(-num3, num5, this.mCurveBorderRight, out this.mCurveWalkingLineLeft))
						{
							return false;
						}
					}
				}
				else
				{
					if (withWalklinie && !this.CreateWalkingCurve(num4, -num5, this.mCurveBorderLeft, out this.mCurveWalkingLine))
					{
						return false;
					}
					if (withDistoration)
					{
						if (!this.CreateWalkingCurve(num2, -num5, this.mCurveBorderLeft, out this.mCurveWalkingLineLeft))
						{
							return false;
						}
						if (!this.CreateWalkingCurve(num3, -num5, this.mCurveBorderLeft, out this.mCurveWalkingLineRight))
						{
							return false;
						}
					}
				}
				return true;
			}
			catch
			{
			}
			return false;
		}
		/// <summary>
		/// Returns null here unless overridden.
		/// </summary>
		public virtual SolidCollList CreateSolids()
		{
			return null;
		}
		/// <summary>
		/// Projects the StaircaseDisoration onto the actual border curves, with first argument
		/// false, unlike the railing builders. Missing borders, a failed projection or any
		/// exception return false.
		/// </summary>
		public bool ProjectingTheDisorationEdgesToTheBorder()
		{
			try
			{
				StairCurve left = this.CurveBorderLeft;
				StairCurve right = this.CurveBorderRight;
				if ((left == null) || (right == null))
				{
					throw new BaseArgumentException(ResourceHelper.GetString("ErrStairDivisionCurveNotPosible"));
				}
				if (!this.mDisoration.ProjectingTheDisorationEdgesToTheBorder(false, left, right))
				{
					throw new BaseArgumentException(ResourceHelper.GetString("ErrStairDivisionCurveNotPosible"));
				}
				return true;
			}
			catch
			{
			}
			return false;
		}
		/// <summary>
		/// Adds addSteps (a negative value removes steps), spreads StairHeight over the new count
		/// and keeps the current going, so the stair length changes. Example: 14 to 15 steps at
		/// going 0.25 and length 3.25 asks for 0.25 * 14 = 3.5, a change of 0.25 passed to
		/// ChangeStairLenght.
		/// </summary>
		public virtual bool ChangeCntSteps(int addSteps, int index)
		{
			this.mProps.StairSteps += addSteps;
			this.mProps.StepHeight = this.mProps.StairHeight / this.mProps.StairSteps;
			return this.ChangeGoing(this.mProps.Going, index);
		}
		/// <summary> Change the staircase lenght and recalculate.</summary>
		/// <param name="deltaLen">Delta lenght in positiv or negativ direction in meters.</param>
		/// <param name="index">
		///    <list>
		///       <item>0=Handle is at top.</item>
		///       <item>1=Handle is at center of the top.</item>
		///       <item>2=Handle is at bottom.</item>
		///       <item>3=Handle arises like a gear at the edge.</item>
		///    </list>
		/// </param>
		/// <returns>True if successfull.</returns>
		/// <seealso cref="M:Torvolio.CyAEC.Elements.Stair.StairMath.StaircaseBase.ChangeGoing(System.Double,System.Int32)" />
		public virtual bool ChangeStairLenght(double deltaLen, int index)
		{
			// Index 0 puts the whole change at the start, 2 at the end; any other index splits it
			// in half.
			double num = 0.5 * deltaLen;
			double num2 = 0.5 * deltaLen;
			if (index == 0)
			{
				num = deltaLen;
				num2 = 0.0;
			}
			else if (index == 2)
			{
				num = 0.0;
				num2 = deltaLen;
			}
			// Clone kept to restore the polygon, because the live points are changed in place
			// below.
			Poly3 poly = this.mProps.InputPolygon.Clone() as Poly3;
			Vector3 vector = new Vector3(this.mProps.InputPolygon.Points[0]);
			Vector3 vector2 = new Vector3(this.mProps.InputPolygon.Points[1]) - vector;
			double num3 = vector2.Length;
			vector2.Normalize();
			int index2 = this.mProps.InputPolygon.PointCount - 1;
			Vector3 vector3 = new Vector3(this.mProps.InputPolygon.Points[index2 - 1]);
			Vector3 vector4 = new Vector3(this.mProps.InputPolygon.Points[index2]);
			Vector3 vector5 = vector4 - vector3;
			double num4 = vector5.Length;
			vector5.Normalize();
			// Moves the start point back along the first segment and the end point forward along
			// the last, so a positive delta lengthens the end segments.
			vector -= vector2 * num;
			vector4 += vector5 * num2;
			this.mProps.InputPolygon.Points[0].CopyValuesFrom(vector);
			this.mProps.InputPolygon.Points[index2].CopyValuesFrom(vector4);
			if (this.CurveWalkingLine == null)
			{
				this.CreateCurves(true, false);
			}
			// The check runs on a new model built from mProps, not on this instance. On failure,
			// or when an affected end segment would be shorter than 0.3, the polygon is restored
			// and false returned; index 3 checks no segment. Example: delta -0.6 at index 0 turns
			// a 0.8 first segment into 0.2 and is undone.
			if (BaseStair.NewStairModel(this.mProps).Compute())
			{
				num3 += num;
				num4 += num2;
				double num5 = 0.3;
				bool flag = false;
				switch (index)
				{
				case 0:
					flag = (num3 < num5);
					break;
				case 1:
					flag = (num3 < num5 || num4 < num5);
					break;
				case 2:
					flag = (num4 < num5);
					break;
				}
				if (flag)
				{
					this.mProps.InputPolygon = poly;
					return false;
				}
			}
			else
			{
				this.mProps.InputPolygon = poly;
				return false;
			}
			return true;
		}
		/// <summary> Change the running length of each step and recalculate.</summary>
		/// <param name="newLen">New going.</param>
		/// <param name="index">
		///    <list>
		///       <item>-1=Number of steps change, because of going can't be changed.</item>
		///       <item>0=Handle is at top.</item>
		///       <item>1=Handle is at center of the top.</item>
		///       <item>2=Handle is at bottom.</item>
		///       <item>3=Handle arises like a gear at the edge.</item>
		///    </list>
		/// </param>
		/// <returns>True if successfull.</returns>
		/// <seealso cref="M:Torvolio.CyAEC.Elements.Stair.StairMath.StaircaseBase.ChangeStairLenght(System.Double,System.Int32)" />
		public virtual bool ChangeGoing(double newLen, int index)
		{
			// Turns a going into a length change: newLen times the going count minus the current
			// length. Example: 0.27 over 12 goings with length 3.0 asks for 3.24, a change of
			// 0.24. A negative index changes no length and sets Going to StairLength / (goings +
			// 1).
			double num = newLen * (double)this.GetCntGoings();
			double stairLength = this.mProps.StairLength;
			double num2 = num - stairLength;
			if (index < 0)
			{
				num2 = 0.0;
				this.mProps.Going = stairLength / (double)(this.GetCntGoings() + 1);
			}
			return this.ChangeStairLenght(num2, index);
		}
		public virtual StairStepBaseCollection GetSteps(StairStepBase stepTemplate)
		{
			return this.GetSteps(stepTemplate, this.CurveBorderLeft, this.CurveBorderRight);
		}
		/// <summary>
		/// Projects the StaircaseDisoration onto left and right when they have no step points yet.
		/// It then asks stepTemplate for one step per index from 0 to CntSteps inclusive; returns
		/// null when no walking line exists.
		/// </summary>
		public virtual StairStepBaseCollection GetSteps(StairStepBase stepTemplate, StairCurve left, StairCurve right)
		{
			if (this.mDisoration != null)
			{
				if (left.Stairs.Count < 1 || right.Stairs.Count < 1)
				{
					this.mDisoration.ProjectingTheDisorationEdgesToTheBorder(true, left, right);
				}
			}
			if (this.CurveWalkingLine != null)
			{
				StairStepBaseCollection stepBaseCollection = new StairStepBaseCollection();
				for (int i = 0; i <= this.CurveWalkingLine.CntSteps; i++)
				{
					stepBaseCollection.Add(stepTemplate.newStep(this, i));
				}
				return stepBaseCollection;
			}
			return null;
		}
		/// <summary>
		/// Same as above, but the steps belong to sCBase and use its curves, while the projection
		/// uses this instance's StaircaseDisoration.
		/// </summary>
		public virtual StairStepBaseCollection GetSteps(StairStepBase stepTemplate, StaircaseBase sCBase)
		{
			if (sCBase != null && sCBase.CurveBorderLeft != null && sCBase.CurveBorderRight != null)
			{
				if (sCBase.CurveBorderLeft.Stairs.Count < 1 || sCBase.CurveBorderRight.Stairs.Count < 1)
				{
					this.mDisoration.ProjectingTheDisorationEdgesToTheBorder(true, sCBase.CurveBorderLeft, sCBase.CurveBorderRight);
				}
				StairStepBaseCollection stepBaseCollection = new StairStepBaseCollection();
				for (int i = 0; i <= sCBase.CurveWalkingLine.CntSteps; i++)
				{
					stepBaseCollection.Add(stepTemplate.newStep(sCBase, i));
				}
				return stepBaseCollection;
			}
			return null;
		}
		/// <summary>
		/// Passes StairStepBase.GetPoly2 the left and right step distances from GetDistanceOfStep,
		/// or 0 when none is found, together with each border's full length. The result is turned
		/// to a positive signed area and closed.
		/// </summary>
		public virtual Poly2 AperturePoly(double roomheight)
		{
			Poly2 poly = null;
			Vector2 distanceOfStep = this.GetDistanceOfStep(roomheight);
			if (distanceOfStep != null)
			{
				poly = StairStepBase.GetPoly2(0.0, distanceOfStep.x, this.CurveBorderLeft.Lenght, this.CurveBorderLeft, distanceOfStep.y, this.CurveBorderRight.Lenght, this.CurveBorderRight);
			}
			else
			{
				poly = StairStepBase.GetPoly2(0.0, 0.0, this.CurveBorderLeft.Lenght, this.CurveBorderLeft, 0.0, this.CurveBorderRight.Lenght, this.CurveBorderRight);
			}
			if (poly == null)
			{
				return null;
			}
			if (poly.SignedArea < 0.0)
			{
				poly.Revert();
			}
			poly.Closed = true;
			return poly;
		}
		/// <summary>
		/// Finds the first step whose height leaves less than Headway below roomheight and returns
		/// its distances on the left and right border. Example: roomheight 2.8 and Headway 2.0 pick
		/// the first step above 0.8. Null when no step qualifies or there are no steps.
		/// </summary>
		public virtual Vector2 GetDistanceOfStep(double roomheight)
		{
			int num = 0;
			StairStepBaseCollection steps = this.GetSteps(new StairStepBase(null, 0));
			if (steps != null)
			{
				foreach (object obj in steps)
				{
					double zlevel = ((StairStepBase)obj).ZLevel;
					if (roomheight - zlevel < this.mProps.Headway)
					{
						return new Vector2(this.CurveBorderLeft.Stairs[num].mDistance, this.CurveBorderRight.Stairs[num].mDistance);
					}
					num++;
				}
			}
			return null;
		}
		internal Poly3List GetBorderPoly(bool bDebug, eBorderPolyType Modus, Vector2List spline, StairCurve Curve)
		{
			// The spline is stretched first so vertical lines at element ends always meet it. Step
			// points lose their earlier involute points, because GetBorderPoly appends to them.
			spline = this.ExtendSpline(spline);
			foreach (object obj in Curve.Stairs)
			{
				StepPoint stepPoint = (StepPoint)obj;
				stepPoint.mInvolutePts = new Vector3List();
			}
			Poly3List poly3List = new Poly3List();
			foreach (CurveBaseEle element in Curve.Elements)
			{
				Poly3 item = this.GetBorderPoly(bDebug, Modus, spline, Curve, element);
				if (item != null)
				{
					poly3List.Add(item);
				}
			}
			return poly3List;
		}
		private Vector2List ExtendSpline(Vector2List spline)
		{
			// Moves the first and last spline points 100 further out along their segments,
			// changing the caller's list. Returns null for an empty list.
			if (spline.Count < 1)
			{
				return null;
			}
			Vector2 vector = spline[1] - spline[0];
			vector.Normalize();
			spline[0] = spline[0] - vector * 100.0;
			int index = spline.Count - 1;
			vector = spline[index] - spline[index - 1];
			vector.Normalize();
			spline[index] = spline[index] + vector * 100.0;
			return spline;
		}
		/// <summary>
		/// Unrolls one border element into (distance along curve, height): a stepped outline from
		/// the StepPoints between element start and end, plus the spline below each tread, both
		/// mapped into 3D with the element's frame. Tread spline points go into each StepPoint's
		/// mInvolutePts. eNormal returns the outline without duplicates, or null under 3 points.
		/// eInvertFlight returns only the spline part plus two base points from AddBaseEdge. Other
		/// modes and errors give null.
		/// </summary>
		internal Poly3 GetBorderPoly(bool bDebug, eBorderPolyType Modus, Vector2List spline, StairCurve Curve, CurveBaseEle element)
		{
			try
			{
				double num = 0.02;
				Poly3 poly = new Poly3();
				double num2 = 0.0;
				int num3 = 1;
				// For eHorizCut on the last element, the profile runs past EndX (by Going if fewer
				// than two steps) and the last StepPoint is included. That point is moved: its
				// distance follows the previous step, and its going becomes the bottom edge
				// offset, which is also the extension.
				if (Curve.Elements.IndexOf(element) == Curve.Elements.Count - 1)
				{
					if (this.mFlightEndTyp == eFlightEndTyp.eHorizCut)
					{
						double bottomEdgeOffset = StraightFlight.GetBottomEdgeOffset(true, this.mProps.StepHeight, this.mProps.Going, this.mProps.FlightpanelThickness);
						num2 = this.mProps.Going;
						num3 = 0;
						if (Curve.Stairs.Count > 1)
						{
							StepPoint stepPoint = Curve.Stairs[Curve.Stairs.Count - 1];
							StepPoint stepPoint2 = Curve.Stairs[Curve.Stairs.Count - 2];
							stepPoint.mDistance = stepPoint2.mDistance + stepPoint2.mGoing;
							stepPoint.mGoing = bottomEdgeOffset;
							num2 = bottomEdgeOffset;
						}
					}
				}
				Vector2 vector = new Vector2();
				Vector2 vector2 = new Vector2();
				if (!element.GetPositionXY(element.StartX, ref vector))
				{
					return null;
				}
				if (!element.GetPositionXY(element.EndX + num2, ref vector2))
				{
					return null;
				}
				Matrix34 matrix = Matrix34.Translation(-element.StartX, 0.0, 0.0) * Matrix34.RotationX(0.0, -1.0) * Matrix34.FromTwoPoints(new Vector3(vector), new Vector3(vector2));
				Line2 line = new Line2(element.StartX, 0.0, element.StartX, 1.0);
				Line2 line2 = new Line2(element.EndX + num2, 0.0, element.EndX + num2, 1.0);
				int index = 0;
				Vector2 vector3 = new Vector2(element.StartX, Curve.Stairs[0].Z);
				// Starts at the first step whose tread end reaches the element start, at that
				// step's height.
				for (int i = 0; i < Curve.Stairs.Count - 1; i++)
				{
					StepPoint stepPoint3 = Curve.Stairs[i];
					if (stepPoint3.mDistance + stepPoint3.mGoing > line.p1.x - 1E-06)
					{
						index = i;
						vector3.x = line.p1.x;
						vector3.y = stepPoint3.Z;
						break;
					}
				}
				poly.Points.Add(new Vector3(vector3.x, vector3.y, 0.0, Curve.Stairs[index]));
				// Adds riser and tread corners until a tread passes the element end, where the
				// outline is cut at EndX plus the extension. It stops without a cut if that step
				// starts at or beyond the end.
				for (int j = index; j < Curve.Stairs.Count - num3; j++)
				{
					StepPoint stepPoint4 = Curve.Stairs[j];
					double num6 = stepPoint4.mDistance + stepPoint4.mGoing;
					if (num3 == 0 && stepPoint4.mGoing < 1E-07)
					{
						num6 += num2;
					}
					if (num6 > line2.p1.x + 1E-06)
					{
						if (line2.p1.x <= stepPoint4.mDistance + 1E-06)
						{
							break;
						}
						poly.Points.Add(new Vector3(stepPoint4.mDistance, stepPoint4.mKoord.z, 0.0, stepPoint4));
						poly.Points.Add(new Vector3(line2.p1.x, stepPoint4.mKoord.z, 0.0));
						break;
					}
					else
					{
						if (j > index)
						{
							poly.Points.Add(new Vector3(stepPoint4.mDistance, stepPoint4.mKoord.z, 0.0, stepPoint4));
						}
						if (line.p1.x < num6 - 1E-06)
						{
							poly.Points.Add(new Vector3(num6, stepPoint4.mKoord.z, 0.0, stepPoint4));
						}
					}
				}
				// Each tagged point followed by a point at least 1e-5 further along becomes a
				// tread segment with its StepPoint.
				StaircaseBase.GoingSegmentCollection dr = new StaircaseBase.GoingSegmentCollection();
				for (int k = 0; k < poly.Points.Count - 1; k++)
				{
					Vector3 vector4 = poly.Points[k];
					if (vector4.Tag != null)
					{
						Vector3 vector5 = poly.Points[k + 1];
						if (vector5.x - vector4.x > 1E-05)
						{
							dr.Add(new StaircaseBase.GoingSegment(new Line2(vector4.x, vector4.y, vector5.x, vector5.y), vector4.Tag as StepPoint));
						}
					}
				}
				int l = 0;
				// l is the spline segment just before the element start. Each tread then looks up
				// its start and end crossings, falling back to segment end points when no crossing
				// exists.
				for (int m = 1; m < spline.Count; m++)
				{
					if (spline[m].x - 1E-06 > element.StartX)
					{
						l = m - 1;
						break;
					}
				}
				int num7 = l + 1;
				Vector3List vector3List = new Vector3List();
				for (int n = 0; n < dr.Count; n++)
				{
					Vector2List vector2List = new Vector2List();
					StaircaseBase.GoingSegment dq = dr[n];
					double x2 = dq.GoingLine.p2.x;
					Line2 aline = new Line2(dq.GoingLine.p1.x, 0.0, dq.GoingLine.p1.x, 1.0);
					Line2 aline2 = new Line2(dq.GoingLine.p2.x, 0.0, dq.GoingLine.p2.x, 1.0);
					Vector2 vector6 = spline[l];
					Vector2 vector7 = spline[l + 1];
					Vector2 vector8 = StairCurve.GetIntersection(new Line2(vector6, vector7), aline, 1E-12);
					if (vector8 != null)
					{
						vector8.Tag = dq.StepReference;
						vector2List.Add(vector8);
					}
					else
					{
						vector6.Tag = dq.StepReference;
						vector2List.Add(vector6);
					}
					for (int num8 = l + 1; num8 < spline.Count - 1; num8++)
					{
						if (spline[num8].x + 1E-06 > x2)
						{
							num7 = num8;
							break;
						}
					}
					double num9 = vector2List[0].x + num;
					// In debug mode, spline points inside the tread are added too, at least 0.02
					// apart.
					if (bDebug)
					{
						for (int num10 = l + 1; num10 < num7; num10++)
						{
							if (spline[num10].x > num9)
							{
								vector2List.Add(spline[num10]);
								num9 = spline[num10].x + num;
							}
						}
					}
					vector6 = spline[num7 - 1];
					vector7 = spline[num7];
					Vector2 vector9 = StairCurve.GetIntersection(new Line2(vector6, vector7), aline2, 1E-12);
					if (vector9 != null)
					{
						vector9.Tag = dq.StepReference;
						vector2List.Add(vector9);
					}
					else
					{
						vector7.Tag = dq.StepReference;
						vector2List.Add(vector7);
					}
					l = num7 - 1;
					Vector3List vector3List2 = new Vector3List();
					foreach (Vector2 vector10 in vector2List)
					{
						Vector3 vector11 = matrix.MultPoint(vector10.x, vector10.y, 0.0);
						vector11.Tag = vector10.Tag;
						vector3List2.Add(vector11);
					}
					// Shared tread ends are added once: each tread's last point is skipped except
					// for the final tread.
					for (int num11 = 0; num11 < vector3List2.Count - 1; num11++)
					{
						vector3List.Add(vector3List2[num11]);
					}
					if (n == dr.Count - 1)
					{
						vector3List.Add(vector3List2[vector3List2.Count - 1]);
					}
					// A step that already holds points from the previous element skips its first
					// new point, which repeats the joint.
					if (dq.StepReference.mInvolutePts.Count == 0)
					{
						foreach (Vector3 obj in vector3List2)
						{
							dq.StepReference.mInvolutePts.Add(obj);
						}
						continue;
					}
					for (int num12 = 1; num12 < vector3List2.Count; num12++)
					{
						dq.StepReference.mInvolutePts.Add(vector3List2[num12]);
					}
				}
				int count = poly.Points.Count;
				Poly3 poly2 = new Poly3();
				foreach (Vector3 vector12 in poly.Points)
				{
					Vector3 vector13 = matrix.MultPoint(vector12);
					vector13.Tag = vector12.Tag;
					poly2.Points.Add(vector13);
				}
				poly = poly2;
				Vector2List vector2List2 = new Vector2List();
				int index2 = vector3List.Count - 1;
				// Spline points are appended in reverse, closing the outline back toward the
				// element start.
				for (int num13 = index2; num13 >= 0; num13--)
				{
					if (num13 == index2)
					{
						poly.Points.Add(new Vector3(vector3List[num13].x, vector3List[num13].y, vector3List[num13].z, vector2List2));
					}
					else
					{
						poly.Points.Add(new Vector3(vector3List[num13].x, vector3List[num13].y, vector3List[num13].z, null));
					}
				}
				int num14 = poly.Points.Count - 1;
				if (Modus == eBorderPolyType.eNormal)
				{
					poly.RemoveDuplicates();
					if (poly.Points.Count < 3)
					{
						return null;
					}
					return poly;
				}
				else if (Modus == eBorderPolyType.eInvertFlight)
				{
					Poly3 poly3 = new Poly3();
					Poly3 poly4 = new Poly3();
					// Points from index count onward are the spline part.
					for (int num15 = count; num15 <= num14; num15++)
					{
						poly4.Points.Add(poly.Points[num15]);
					}
					poly4.RemoveDuplicates();
					foreach (Vector3 vector14 in this.AddBaseEdge(Curve, element, poly4).Points)
					{
						poly3.Points.Add(vector14);
					}
					return poly3;
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, "GetBorderPoly", ex, LoggingType.Exception);
			}
			return null;
		}
		/// <summary>
		/// Appends base points under the border polygon's last and first points. The first call
		/// after ReplacementSolid fixes mBaseLevel: below the stair, the last point's height minus
		/// mAddHeight; above it, plus mAddHeight and StairHeight. Example: height 0.18 and
		/// mAddHeight 0.5 below the stair give -0.32.
		/// </summary>
		private Poly3 AddBaseEdge(StairCurve Curve, CurveBaseEle element, Poly3 BorderPoly)
		{
			Poly3 poly = new Poly3();
			poly.Points.AddRange(BorderPoly.Points);
			int index = BorderPoly.Points.Count - 1;
			if (this.mComputeBaseLevel)
			{
				if (!this.mAboveStair)
				{
					this.mBaseLevel = BorderPoly.Points[index].z - this.mAddHeight;
				}
				else
				{
					this.mBaseLevel = BorderPoly.Points[index].z + this.mAddHeight + this.mProps.StairHeight;
				}
				this.mComputeBaseLevel = false;
			}
			Vector3 item = new Vector3(BorderPoly.Points[index].x, BorderPoly.Points[index].y, this.mBaseLevel);
			poly.Points.Add(item);
			Vector3 item2 = new Vector3(BorderPoly.Points[0].x, BorderPoly.Points[0].y, this.mBaseLevel);
			poly.Points.Add(item2);
			return poly;
		}
		/// <summary>
		/// For each step index present on both borders, joins Border1's involute points with
		/// Border2's in reverse, drops duplicates and tessellates. Each triangle corner takes the
		/// height of the matching involute point from either list, or -1 when none matches. A
		/// second outline of only StepPoint-tagged corners, all at Border1's step height, goes to
		/// PolyListMarkierung. Steps with fewer than three points are skipped. Returns true when
		/// any triangle exists and false on exceptions.
		/// </summary>
		internal bool GetStepPolys(StairCurve Border1, StairCurve Border2, out Poly3List PolyList, out Poly3List PolyListMarkierung)
		{
			PolyList = new Poly3List();
			PolyListMarkierung = new Poly3List();
			try
			{
				StepPointCollection stairs = Border1.Stairs;
				StepPointCollection stairs2 = Border2.Stairs;
				for (int i = 0; i < stairs.Count; i++)
				{
					StepPoint stepPoint = stairs[i];
					if (stepPoint != null)
					{
						StepPoint stepPoint2 = stairs2[i];
						if (stepPoint2 != null)
						{
							Poly3 poly = new Poly3();
							foreach (Vector3 vector in stepPoint.mInvolutePts)
							{
								poly.Points.Add(new Vector3(vector.x, vector.y, vector.z));
							}
							for (int j = stepPoint2.mInvolutePts.Count - 1; j >= 0; j--)
							{
								poly.Points.Add(new Vector3(stepPoint2.mInvolutePts[j].x, stepPoint2.mInvolutePts[j].y, stepPoint2.mInvolutePts[j].z));
							}
							int pointCount = poly.Points.Count;
							if (pointCount >= 3)
							{
								poly.RemoveDuplicates();
								// pointCount was taken before RemoveDuplicates, so this traces
								// only when points were removed.
								if (pointCount != poly.Points.Count)
								{
									Trace.WriteLine("** Nullstrecken wurden entfernt");
								}
								foreach (Triangle3 triangle in Tesselator.Tesselate(poly))
								{
									Poly3 poly2 = new Poly3();
									poly2.Points.Add(this.GetPointWithZ(triangle.p1, stepPoint, stepPoint2));
									poly2.Points.Add(this.GetPointWithZ(triangle.p2, stepPoint, stepPoint2));
									poly2.Points.Add(this.GetPointWithZ(triangle.p3, stepPoint, stepPoint2));
									PolyList.Add(poly2);
								}
								Poly3 poly3 = new Poly3();
								foreach (Vector3 vector2 in stepPoint.mInvolutePts)
								{
									if (vector2.Tag is StepPoint)
									{
										poly3.Points.Add(new Vector3(vector2.x, vector2.y, stepPoint.mKoord.z));
									}
								}
								for (int k = stepPoint2.mInvolutePts.Count - 1; k >= 0; k--)
								{
									if (stepPoint2.mInvolutePts[k].Tag is StepPoint)
									{
										poly3.Points.Add(new Vector3(stepPoint2.mInvolutePts[k].x, stepPoint2.mInvolutePts[k].y, stepPoint.mKoord.z));
									}
								}
								PolyListMarkierung.Add(poly3);
							}
						}
					}
				}
				return PolyList.Count > 0;
			}
			catch
			{
			}
			return false;
		}
		/// <summary>
		/// Triangles only; null when GetStepPolys found none or failed.
		/// </summary>
		internal Poly3List GetStepSurfaces(StairCurve Border1, StairCurve Border2)
		{
			Poly3List poly3List;
			Poly3List poly3List2;
			return !this.GetStepPolys(Border1, Border2, out poly3List, out poly3List2) ? null : poly3List;
		}
		/// <summary>
		/// Returns the height of the involute point within 1e-6 in XY (squared distance 1e-12), or
		/// null.
		/// </summary>
		private Vector3 GetPointWithZ(Vector3 p, StepPoint d)
		{
			foreach (Vector3 vector in d.mInvolutePts)
			{
				double num = p.x - vector.x;
				double num2 = p.y - vector.y;
				if (num * num + num2 * num2 < 1E-12)
				{
					return new Vector3(p.x, p.y, vector.z);
				}
			}
			return null;
		}
		private Vector3 GetPointWithZ(Vector3 p, StepPoint d1, StepPoint d2)
		{
			Vector3 vector = this.GetPointWithZ(p, d1);
			if (vector != null)
			{
				return vector;
			}
			vector = this.GetPointWithZ(p, d2);
			if (vector != null)
			{
				return vector;
			}
			return new Vector3(p.x, p.y, -1.0);
		}
		/// <summary> Create replacement solid to move the stair. </summary>
		/// <param name="offset"></param><param name="addHeight"></param>
		/// <param name="aboveStair"></param><param name="tPoints"></param>
		/// <returns></returns>
		public virtual Solid ReplacementSolid(double offset, double addHeight, bool aboveStair, out SolidCollList tPoints)
		{
			tPoints = null;
			try
			{
				Solid solid = new Solid();
				this.mAboveStair = aboveStair;
				this.mAddHeight = addHeight;
				this.mComputeBaseLevel = true;
				double offset2 = offset;
				Vector2List vector2List = this.CurveBorderLeft.CreateSpline(offset2, false);
				Vector2List vector2List2 = this.CurveBorderRight.CreateSpline(offset2, false);
				Poly3List poly3List = this.GetBorderPoly(false, eBorderPolyType.eInvertFlight, vector2List, this.CurveBorderLeft);
				Poly3List poly3List2 = this.GetBorderPoly(false, eBorderPolyType.eInvertFlight, vector2List2, this.CurveBorderRight);
				Poly3List poly3List3 = new Poly3List();
				poly3List3.Add(this.CreateStartFace(poly3List, poly3List2, aboveStair, addHeight));
				poly3List3.Add(this.CreateEndFace(poly3List, poly3List2, aboveStair, addHeight));
				foreach (Poly3 poly in poly3List)
				{
					poly.Closed = true;
					if (!aboveStair)
					{
						poly.Revert();
					}
					poly3List3.Add(poly);
				}
				foreach (Poly3 poly2 in poly3List2)
				{
					poly2.Closed = true;
					if (aboveStair)
					{
						poly2.Revert();
					}
					poly3List3.Add(poly2);
				}
				foreach (Poly3 poly3 in this.GetStepSurfaces(this.CurveBorderLeft, this.CurveBorderRight))
				{
					if (!aboveStair)
					{
						poly3.Revert();
					}
					poly3List3.Add(poly3);
				}
				poly3List3.Add(this.CreateBaseFace());
				double num = 1.0;
				Poly3List poly3List4 = new Poly3List();
				foreach (Poly3 poly4 in poly3List3)
				{
					Poly3 poly5 = new Poly3();
					foreach (Vector3 vector in poly4.Points)
					{
						poly5.Points.Add(vector * num);
					}
					poly3List4.Add(poly5);
				}
				poly3List3 = poly3List4;
				solid.Construct(poly3List3);
				// Lowered by StepThickness after construction.
				solid.Translate(0.0, 0.0, -this.mProps.StepThickness);
				return solid;
			}
			catch
			{
			}
			throw new BaseArgumentException(ResourceHelper.GetString("ErrCantCreateReplacementSolid"));
		}
		/// <summary>
		/// Tags each vertex with a list of coincident vertices (within 1e-6) from other polygons,
		/// nulling matched vertices' tags so each group is counted once. It then returns clones of
		/// vertices with fewer than two matches, or null when there are none. All Tag values are
		/// overwritten.
		/// </summary>
		private Vector3List GetOpenPoints(Poly3List PolyList)
		{
			Vector3List vector3List = new Vector3List();
			foreach (Poly3 poly in PolyList)
			{
				foreach (Vector3 vector in poly.Points)
				{
					vector.Tag = new Vector3List();
				}
			}
			foreach (Poly3 poly2 in PolyList)
			{
				foreach (Vector3 vector2 in poly2.Points)
				{
					if (vector2.Tag != null)
					{
						foreach (Poly3 poly3 in PolyList)
						{
							if (!poly2.Equals(poly3))
							{
								foreach (Vector3 vector3 in poly3.Points)
								{
									if (vector3.Tag != null)
									{
										if (vector2.GetDistanceTo(vector3) < 1E-06)
										{
											(vector2.Tag as Vector3List).Add(vector3);
											vector3.Tag = null;
										}
									}
								}
							}
						}
					}
				}
			}
			foreach (Poly3 poly4 in PolyList)
			{
				foreach (Vector3 vector4 in poly4.Points)
				{
					if (vector4.Tag != null)
					{
						Vector3List vector3List3 = vector4.Tag as Vector3List;
						if (vector3List3 != null && vector3List3.Count < 2)
						{
							vector3List.Add(vector4.Clone() as Vector3);
						}
					}
				}
			}
			if (vector3List.Count < 1)
			{
				return null;
			}
			return vector3List;
		}
		/// <summary>
		/// Closing face at the flight start, built from the first element on each side. With
		/// eInvertFlight polygons, Count - 3 is the underside point at the element start and Count
		/// - 2 the base point below it. Stores in mLevelOffset the right side's start height
		/// shifted by offset, plus StairHeight above the stair. Returns null on error.
		/// </summary>
		private Poly3 CreateStartFace(Poly3List l1, Poly3List l2, bool Above, double offset)
		{
			try
			{
				Poly3 poly = new Poly3();
				int index = l1[0].Points.Count - 2;
				int index2 = l1[0].Points.Count - 3;
				int index3 = l2[0].Points.Count - 2;
				int index4 = l2[0].Points.Count - 3;
				Vector3 vector = l1[0].Points[index];
				Vector3 vector2 = l1[0].Points[index2];
				Vector3 vector3 = l2[0].Points[index3];
				Vector3 vector4 = l2[0].Points[index4];
				Vector3 vector5 = null;
				if (Above)
				{
					offset += this.mProps.StairHeight;
					vector5 = new Vector3(vector4.x, vector4.y, vector4.z + offset);
				}
				else
				{
					vector5 = new Vector3(vector4.x, vector4.y, vector4.z - offset);
				}
				this.mLevelOffset = vector5.z;
				poly.Points.Add(vector2);
				poly.Points.Add(vector4);
				poly.Points.Add(vector3);
				poly.Points.Add(vector);
				poly.Closed = true;
				if (!Above)
				{
					poly.Revert();
				}
				return poly;
			}
			catch
			{
			}
			return null;
		}
		/// <summary>
		/// Closing face at the flight end, built from the last element on each side. Points[0] is
		/// the underside end point and the last point is the base point under it. In both branches
		/// the right end point lands at the height mLevelOffset held on entry. Only the XY of the
		/// stored end points is read later, by CreateBaseFace.
		/// </summary>
		private Poly3 CreateEndFace(Poly3List l1, Poly3List l2, bool Above, double offset)
		{
			Poly3 poly = new Poly3();
			int index = l1.Count - 1;
			int index2 = l2.Count - 1;
			int index3 = l1[index].Points.Count - 1;
			int index4 = l2[index2].Points.Count - 1;
			Vector3 vector = l1[index].Points[index3];
			Vector3 vector2 = l1[index].Points[0];
			Vector3 vector3 = l2[index2].Points[index4];
			Vector3 vector4 = l2[index2].Points[0];
			Vector3 vector5 = null;
			Vector3 vector6 = null;
			if (Above)
			{
				this.mLevelOffset = vector4.z + offset - this.mLevelOffset;
				offset -= this.mLevelOffset;
				vector5 = new Vector3(vector4.x, vector4.y, vector4.z + offset);
				vector6 = new Vector3(vector2.x, vector2.y, vector2.z + offset);
			}
			else
			{
				offset += this.mProps.StairHeight;
				this.mLevelOffset = vector4.z - offset - this.mLevelOffset;
				offset += this.mLevelOffset;
				vector5 = new Vector3(vector4.x, vector4.y, vector4.z - offset);
				vector6 = new Vector3(vector2.x, vector2.y, vector2.z - offset);
			}
			this.mHeightDelta = this.mLevelOffset;
			this.mEndPointLeft = vector6;
			this.mEndPointRight = vector5;
			poly.Points.Add(vector2);
			poly.Points.Add(vector4);
			poly.Points.Add(vector3);
			poly.Points.Add(vector);
			poly.Closed = true;
			if (Above)
			{
				poly.Revert();
			}
			return poly;
		}
		/// <summary>
		/// Flat base at mBaseLevel: left border points from start to end, then right border points
		/// from end back to start, with each border's last point moved to the end face corner.
		/// Reversed above the stair.
		/// </summary>
		private Poly3 CreateBaseFace()
		{
			Vector3 vector = this.mEndPointLeft;
			Poly2 poly = new Poly2();
			poly.Points.AddRange(this.CurveBorderLeft.GetPointsXY().Points);
			poly.Points[poly.PointCount - 1].x = vector.x;
			poly.Points[poly.PointCount - 1].y = vector.y;
			vector = this.mEndPointRight;
			Poly2 poly2 = new Poly2();
			poly2.Points.AddRange(this.CurveBorderRight.GetPointsXY().Points);
			poly2.Points[poly2.PointCount - 1].x = vector.x;
			poly2.Points[poly2.PointCount - 1].y = vector.y;
			for (int i = poly2.Points.Count - 1; i >= 0; i--)
			{
				poly.Points.Add(poly2.Points[i]);
			}
			Poly3 poly3 = new Poly3(poly, this.mBaseLevel);
			if (this.mAboveStair)
			{
				poly3.Revert();
			}
			return poly3;
		}
		/// <summary>
		/// One tread in unrolled coordinates. GoingLine runs from tread start to tread end at the
		/// tread's height, and StepReference is the StepPoint that collects its involute points.
		/// </summary>
		internal class GoingSegment
		{
			public StepPoint StepReference;
			public Vector3List Points = new Vector3List();
			public Line2 GoingLine = new Line2();
			public GoingSegment(Line2 l, StepPoint s)
			{
				this.GoingLine = l;
				this.StepReference = s;
			}
		}
		/// <summary>
		/// Typed list of GoingSegment; Add ignores null and returns -1.
		/// </summary>
		internal class GoingSegmentCollection : CollectionBase
		{
			public int Add(StaircaseBase.GoingSegment p)
			{
				if (p == null)
				{
					return -1;
				}
				return base.List.Add(p);
			}
			public void AddRange(StaircaseBase.GoingSegmentCollection pcol)
			{
				if (pcol == null)
				{
					return;
				}
				foreach (StaircaseBase.GoingSegment value in pcol)
				{
					base.List.Add(value);
				}
			}
			public StaircaseBase.GoingSegment this[int i]
			{
				get
				{
					return (StaircaseBase.GoingSegment)base.List[i];
				}
				set
				{
					base.List[i] = value;
				}
			}
		}
	}
}
