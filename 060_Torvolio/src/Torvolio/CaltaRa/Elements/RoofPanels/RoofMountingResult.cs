/*
 * Holds and computes the mounting layout of one panel field on a roof: profile axes, anchor
 * points, module clamps, rail clamps and the largest spans and overhangs measured along the
 * profiles. ComputeVerticalAxes picks vertical profiles from given rafter lines.
 * ComputeHorizontalAxes lays profiles under each module row and trims them against the vertical
 * ones. The anchor, clamp and rail-clamp methods read those axis lists, so they run after the
 * axes, and ComputeRealValues measures the results. The Compute methods append to the shared lists
 * without clearing them, so a recompute needs Clear first.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

namespace Torvolio.CaltaRa.Elements.RoofPanels
{
	[Serializable, ClassVersion(3)]
	public class RoofMountingResult : ICloneable, ISerializable, ICopyable<RoofMountingResult>
	{
		#region fields

		/// <summary>
		/// Filled by ComputeHorizontalAxes: each module row gives a lower line and, when it fits
		/// inside the area, an upper line.
		/// </summary>
		private readonly Line3List profileAxesH = new Line3List();
		/// <summary>
		/// Copied, serialized, cleared and summed like the other lists.
		/// </summary>
		private readonly Line3List profileAxesHLower = new Line3List();
		/// <summary>
		/// Filled by devComputeRafter; each line's Tag holds the mounting area it was built for,
		/// which ComputeHorizontalAxes checks.
		/// </summary>
		private readonly Line3List profileAxesV = new Line3List();
		private readonly Vector3List anchorPositions = new Vector3List();
		private readonly Vector3List endClampPositions = new Vector3List();
		private readonly Vector3List midClampPositions = new Vector3List();
		private readonly Vector3List railClampPositions = new Vector3List();
		/// <summary>
		/// The plain values are measured against anchors on the bottom profiles, the C values
		/// against crossings of the top profiles; both are set by ComputeRealValues and stay 0
		/// until then.
		/// </summary>
		private double realMidSpan = 0;
		private double realMidSpanC = 0;
		private double realOverhang = 0;
		private double realOverhangC = 0;
		/// <summary>
		/// Read by ComputeAnchorPositions and ComputeRealValues; only the first constructor and
		/// devSetMountingData set it, and it is neither copied nor serialized.
		/// </summary>
		private RoofMountingData roofMountingData;

		private const int CLASS_VERSION = 3;

		#endregion

		#region ctors

		public RoofMountingResult(RoofMountingData roofMountingData)
		{
			if (roofMountingData == null)
			{
				throw new BaseArgumentNullException(nameof(roofMountingData));
			}

			this.roofMountingData = roofMountingData;
		}

		/// <summary>
		/// Copies the lists and real values, but roofMountingData stays null, so devSetMountingData
		/// must run before ComputeAnchorPositions or ComputeRealValues; a null source fails on the
		/// call.
		/// </summary>
		public RoofMountingResult(RoofMountingResult source)
		{
			source.devCopyValuesTo(this);
		}

		#endregion

		#region ISerializable

		/// <summary>
		/// Field initializers run before this body, so every list exists even if reading stops
		/// partway. The version checked is the type's current class version, not one stored in
		/// info: with version 3 the four doubles and profileAxesHLower are read too, so all eleven
		/// entries written by GetObjectData must be present.
		/// </summary>
		protected RoofMountingResult(SerializationInfo info, StreamingContext context)
		{
			try
			{
				profileAxesH = (Line3List)info.GetValue("profileAxesH", typeof(Line3List));
				profileAxesV = (Line3List)info.GetValue("profileAxesV", typeof(Line3List));
				anchorPositions = (Vector3List)info.GetValue("anchorPositions", typeof(Vector3List));
				endClampPositions = (Vector3List)info.GetValue("endClampPositions", typeof(Vector3List));
				midClampPositions = (Vector3List)info.GetValue("midClampPositions", typeof(Vector3List));
				railClampPositions = (Vector3List)info.GetValue("railClampPositions", typeof(Vector3List));
				int cv = Torvolio.PrilaZo.Serialization.Util.GetCurrentClassVersion(this.GetType().FullName);
				if (cv > 1)
				{
					realMidSpan = info.GetDouble("realMidSpan");
					realMidSpanC = info.GetDouble("realMidSpanC");
					realOverhang = info.GetDouble("realOverhang");
					realOverhangC = info.GetDouble("realOverhangC");
				}
				if (cv > 2)
				{
					profileAxesHLower = (Line3List)info.GetValue("profileAxesHLower", typeof(Line3List));
				}
			}
			catch (Exception e)
			{
				// On any read failure all seven lists are reset to empty; the doubles keep what
				// was read before the failure, which is 0 if the lists failed.
				Logging.Log(this, e);
				profileAxesH = new Line3List();
				profileAxesV = new Line3List();
				anchorPositions = new Vector3List();
				endClampPositions = new Vector3List();
				midClampPositions = new Vector3List();
				railClampPositions = new Vector3List();
				profileAxesHLower = new Line3List();
			}
		}

		/// <summary>
		/// Goes through the copy constructor, so the clone has no mounting data either.
		/// </summary>
		public virtual object Clone()
		{
			return new RoofMountingResult(this);
		}

		/// <summary>
		/// Writes the seven lists and four doubles; roofMountingData is not written.
		/// </summary>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("profileAxesH", profileAxesH);
			info.AddValue("profileAxesV", profileAxesV);
			info.AddValue("anchorPositions", anchorPositions);
			info.AddValue("endClampPositions", endClampPositions);
			info.AddValue("midClampPositions", midClampPositions);
			info.AddValue("railClampPositions", railClampPositions);
			info.AddValue("realMidSpan", realMidSpan);
			info.AddValue("realMidSpanC", realMidSpanC);
			info.AddValue("realOverhang", realOverhang);
			info.AddValue("realOverhangC", realOverhangC);
			info.AddValue("profileAxesHLower", profileAxesHLower);
		}

		#endregion

		#region ICopyable<RoofMountingResult>

		/// <summary>
		/// Throws on null and returns at once when copying onto itself; otherwise replaces every
		/// list and real value of destination, but not its mounting data.
		/// </summary>
		public virtual void CopyValuesTo(RoofMountingResult destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException(nameof(destination));
			}
			if (destination == this)
			{
				return;
			}

			this.devCopyValuesTo(destination);
		}

		/// <summary>
		/// Delegates to source.CopyValuesTo, so an override in source's type decides how the copy
		/// is made.
		/// </summary>
		public virtual void CopyValuesFrom(RoofMountingResult source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException(nameof(source));
			}
			if (source == this)
			{
				return;
			}

			source.CopyValuesTo(this);
		}

		#endregion

		#region properties

		public Line3List ProfileAxesH => profileAxesH;
		public Line3List ProfileAxesHLower => profileAxesHLower;
		public Line3List ProfileAxesV => profileAxesV;
		public Vector3List AnchorPositions => anchorPositions;
		public Vector3List EndClampPositions => endClampPositions;
		public Vector3List MidClampPositions => midClampPositions;
		public Vector3List RailClampPositions => railClampPositions;
		/// <summary>
		/// Sum over non-null lines; 0 for an empty list. The two properties below work the same way
		/// on their lists.
		/// </summary>
		public double TotalProfileLengthH
		{
			get
			{
				double length = 0;
				foreach (Line3 line in profileAxesH)
				{
					if (line != null)
					{
						length += line.Length;
					}
				}
				return length;
			}
		}
		public double TotalProfileLengthHLower
		{
			get
			{
				double length = 0;
				foreach (Line3 line in profileAxesHLower)
				{
					if (line != null)
					{
						length += line.Length;
					}
				}
				return length;
			}
		}
		public double TotalProfileLengthV
		{
			get
			{
				double length = 0;
				foreach (Line3 line in profileAxesV)
				{
					if (line != null)
					{
						length += line.Length;
					}
				}
				return length;
			}
		}
		public double RealMidSpan => realMidSpan;
		public double RealMidSpanC => realMidSpanC;
		public double RealOverhang => realOverhang;
		public double RealOverhangC => realOverhangC;

		#endregion

		#region public methods

		/// <summary>
		/// Keeps the real values and mounting data; those change only on the next ComputeRealValues
		/// that finds profiles.
		/// </summary>
		public void Clear()
		{
			profileAxesH.Clear();
			profileAxesHLower.Clear();
			profileAxesV.Clear();
			anchorPositions.Clear();
			endClampPositions.Clear();
			midClampPositions.Clear();
			railClampPositions.Clear();
		}
		
		/// <summary>
		/// Returns without change when the plant has no vertical profile; otherwise appends the
		/// chosen rafter axes to profileAxesV.
		/// </summary>
		public void ComputeVerticalAxes(Poly2 mountingArea, BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps, Line3List localRafters)
		{
			if (plantProps.MountingData.ProfileV == null)
			{
				return;
			}
			devComputeRafter(mountingArea, plantProps, panelProps, localRafters, profileAxesV);
		}

		public void ComputeHorizontalAxes(Poly2 mountingArea, BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps)
		{
			if (mountingArea == null || !mountingArea.IsValid)
			{
				return;
			}

			// The bounding box is cached in the polygon's Tag so later calls and devComputeRafter
			// reuse it; a Tag holding any other type is replaced.
			BBox2 areaBbox = mountingArea.Tag as BBox2;
			if (areaBbox == null)
			{
				areaBbox = mountingArea.GetBBox();
				mountingArea.Tag = areaBbox;
			}

			// Over the vertical axes built for this same area, maxX ends as the smallest p1.x and
			// minX as the largest p2.x; with no such axes they stay at the extremes.
			double maxX = double.MaxValue;
			double minX = double.MinValue;
			foreach (Line3 rafter in profileAxesV)
			{
				if (rafter.Tag == mountingArea)
				{
					if (rafter.p1.x < maxX)
					{
						maxX = rafter.p1.x;
					}
					if (rafter.p2.x > minX)
					{
						minX = rafter.p2.x;
					}
				}
			}

			// After this, maxX is at most the area's minimum x and minX at least its maximum x.
			maxX = Util.Min(maxX, areaBbox.min.x);
			minX = Util.Max(minX, areaBbox.max.x);

			// A run end is snapped to minX or maxX only when it lies on the inner side and less
			// than half a panel width away.
			double maxDistHoriz = 0.5 * panelProps.Width;
			double panelHeight = panelProps.Height;
			double plantHeight = plantProps.GetPlantHeight(panelProps, false);
			double plantWidth = plantProps.GetPlantWidth(panelProps, false);
			// Each row gets two profiles at centerY ± distVert; for example panel height 1.7 and
			// DistanceRatioVert 0.5 give distVert 0.425.
			double distVert = 0.5 * (plantProps.MountingData.DistanceRatioVert * panelHeight);
			// Places the axis half a profile height below -0.5 * Depth; vertical axes sit below
			// the full ProfileHeightH and rail clamps between the two levels.
			double zd = -0.5 * panelProps.Depth - 0.5 * plantProps.MountingData.ProfileHeightH;
			for (int y = 0; y < plantProps.CountY; y++)
			{
				// Rows are stacked from -0.5 * plantHeight upward: with height 1.7, DistanceY 0.02
				// and plantHeight 3.42, row 1 gives 2.55 + 0.02 - 1.71 = 0.86.
				double centerY = (panelHeight * (y + 0.5)) + plantProps.DistanceY * y - 0.5 * plantHeight;
				// Rows grow in y, so a row whose upper profile is still below the area is skipped,
				// and the first row whose lower profile is above it ends the loop.
				if (centerY + distVert < areaBbox.min.y)
				{
					continue;
				}
				if (centerY - distVert > areaBbox.max.y)
				{
					break;
				}
				// Returns x ranges of the runs of modules inside the area in this row, or null
				// when there are none.
				Line3List lines = devCreateHorizontalProfileLines(plantProps, panelProps, mountingArea, y, -0.5 * plantWidth);
				if (lines == null)
				{
					continue;
				}
				foreach (Line3 line in lines)
				{
					if (line.p1.x > minX && Util.Abs(line.p1.x - minX) < maxDistHoriz)
					{
						line.p1.x = minX;
					}
					if (line.p2.x < maxX && Util.Abs(maxX - line.p2.x) < maxDistHoriz)
					{
						line.p2.x = maxX;
					}

					// The lower profile is always added; both are lengthened by ExtensionHori at
					// each end and get their y and z here, since the run lines carry only x.
					profileAxesH.Add(new Line3(line.p1.x - plantProps.MountingData.ExtensionHori, centerY - distVert, zd, line.p2.x + plantProps.MountingData.ExtensionHori, centerY - distVert, zd));
					if (centerY + distVert < areaBbox.max.y)
					{
						profileAxesH.Add(new Line3(line.p1.x - plantProps.MountingData.ExtensionHori, centerY + distVert, zd, line.p2.x + plantProps.MountingData.ExtensionHori, centerY + distVert, zd));
					}
				}
			}
		}

		/// <summary>
		/// Places anchors along each vertical profile, or across the horizontal profiles when there
		/// are none; needs roofMountingData set.
		/// </summary>
		public void ComputeAnchorPositions(Poly2 mountingArea, BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps, Line3List localRafters, double parentDepthOffset)
		{
			// A zero step would never advance the placement loops below.
			if (Util.NearZero(roofMountingData.MaxAnchorDistanceVert))
			{
				return;
			}

			// Anchors lie below the panel by the mounting construction depth and the caller's
			// extra depth offset.
			double zpos = -0.5 * panelProps.Depth - plantProps.MountingData.MountingConstructionDepth - parentDepthOffset;
			Line3List rafters;
			
			#region profileV

			foreach (Line3 line in profileAxesV)
			{
				BBox3 lineBbox = line.GetBBox();
				double recentStartY = lineBbox.min.y;
				double recentEndY = lineBbox.max.y;
				// Both directions start from the line's point at 0.5, taken as the middle in the
				// example below.
				Vector3 cop = line.CreateCollinearPointEx(0.5);
				cop.z = zpos;

				// up
				double up = cop.y + 0.5 * roofMountingData.MaxAnchorDistanceVert;
				// Example: a line from y 0 to 5, step 1.2 and MaxAnchorExtension 0.5 give anchors
				// at 3.1 and 4.3 going up; the next value 5.5 stops the loop.
				while (up < recentEndY)
				{
					cop.y = up;
					anchorPositions.Add(new Vector3(cop));
					up += roofMountingData.MaxAnchorDistanceVert;
				}
				// Steps back to the last placed anchor (4.3 in the example); since 5 - 4.3 = 0.7
				// exceeds 0.5, one more anchor is added at 4.5.
				up -= roofMountingData.MaxAnchorDistanceVert;
				if (recentEndY - up > roofMountingData.MaxAnchorExtension)
				{
					cop.y = recentEndY - roofMountingData.MaxAnchorExtension;
					anchorPositions.Add(new Vector3(cop));
				}


				// down
				cop = line.CreateCollinearPointEx(0.5);
				cop.z = zpos;

				// Mirrors the upward pass: anchors at 1.9 and 0.7, then a gap of 0.7 to the start
				// adds one more at 0.5.
				double down = cop.y - 0.5 * roofMountingData.MaxAnchorDistanceVert;
				while (down > recentStartY)
				{
					cop.y = down;
					anchorPositions.Add(new Vector3(cop));
					down -= roofMountingData.MaxAnchorDistanceVert;
				}
				down += roofMountingData.MaxAnchorDistanceVert;
				if (Util.Abs(recentStartY - down) > roofMountingData.MaxAnchorExtension)
				{
					cop.y = recentStartY + roofMountingData.MaxAnchorExtension;
					anchorPositions.Add(new Vector3(cop));
				}
			}

			#endregion

			#region profileH

			// The horizontal branch runs only when there are no vertical profiles but there are
			// horizontal ones.
			if (profileAxesV.Count > 0 || profileAxesH.Count == 0)
			{
				return;
			}
			rafters = new Line3List();
			// These rafters are chosen as in ComputeVerticalAxes but kept in a local list, so
			// profileAxesV stays empty.
			devComputeRafter(mountingArea, plantProps, panelProps, localRafters, rafters);
			foreach (Line3 lineH in profileAxesH)
			{
				foreach (Line3 rafter in rafters)
				{
					// Every rafter whose x lies within the profile's x range, ends included, gives
					// one anchor at that x on the profile's y.
					if (rafter.p1.x < Util.Min(lineH.p1.x, lineH.p2.x) || rafter.p1.x > Util.Max(lineH.p1.x, lineH.p2.x))
					{
						continue;
					}

					anchorPositions.Add(new Vector3(rafter.p1.x, lineH.p1.y, zpos));
				}
			}

			#endregion
		}

		/// <summary>
		/// For each grid field and each horizontal profile whose y lies inside that field's row,
		/// places clamps at the field's left edge, plus a right-edge clamp for the last column.
		/// </summary>
		public void ComputeModuleClampPositions(BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps)
		{
			double zd = -0.5 * panelProps.Depth;
			double plantWidth = plantProps.GetPlantWidth(panelProps, false);
			double plantHeight = plantProps.GetPlantHeight(panelProps, false);
			double width = panelProps.Width;
			double height = panelProps.Height;
			for (int x = 0; x < plantProps.CountX; x++)
			{
				// Example: plantWidth 3.04, width 1 and DistanceX 0.02 give column 1 the span
				// -0.50 to 0.50.
				double xLeft = -0.5 * plantWidth + width * x + plantProps.DistanceX * x;
				double xRight = -0.5 * plantWidth + width * (x + 1) + plantProps.DistanceX * x;
				for (int y = 0; y < plantProps.CountY; y++)
				{
					double yDown = -0.5 * plantHeight + height * y + plantProps.DistanceY * y;
					double yUp = -0.5 * plantHeight + height * (y + 1) + plantProps.DistanceY * y;
					foreach (Line3 line in profileAxesH)
					{
						// The row bounds are inclusive, so with DistanceY 0 a profile exactly on
						// the edge between two rows gets clamps from both.
						if (line.p1.y < yDown || line.p1.y > yUp)
						{
							continue;
						}

						if (plantProps.GridFieldHasModule(x, y))
						{
							// Two neighbouring modules share one mid clamp in the middle of the
							// gap, -0.51 in the example above.
							if (plantProps.GridFieldHasModule(x - 1, y))
							{
								midClampPositions.Add(new Vector3(xLeft - 0.5 * plantProps.DistanceX, line.p1.y, zd));
							}
							else
							{
								// End clamps at a module's left edge carry false as the fourth
								// argument, those at a module's right edge carry true.
								endClampPositions.Add(new Vector3(xLeft, line.p1.y, zd, false));
							}
						}
						else if (plantProps.GridFieldHasModule(x - 1, y))
						{
							// An empty field after a module closes that module with an end clamp
							// at its right edge, one gap to the left.
							endClampPositions.Add(new Vector3(xLeft - plantProps.DistanceX, line.p1.y, zd, true));
						}

						if (x == plantProps.CountX - 1 && plantProps.GridFieldHasModule(x, y))
						{
							endClampPositions.Add(new Vector3(xRight, line.p1.y, zd, true));
						}
					}
				}
			}
		}

		/// <summary>
		/// Needs both profile directions; every crossing of a horizontal with a vertical axis gets
		/// one rail clamp.
		/// </summary>
		public void ComputeRailClampPositions(BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps)
		{
			if (profileAxesH.Count == 0 || profileAxesV.Count == 0)
			{
				return;
			}
			double z = -0.5 * panelProps.Depth - plantProps.MountingData.ProfileHeightH;
			foreach (Line3 lineH in profileAxesH)
			{
				Line2 lineH2d = new Line2(lineH);
				foreach (Line3 lineV in profileAxesV)
				{
					Line2 lineV2d = new Line2(lineV);
					IntersectionResult ir = lineH2d.Intersection(lineV2d);
					// Crossings at or within 1e-05 of either line's end, in line parameter, are
					// skipped.
					if (!(ir.IsIntersecting && ir.LambdaA > 1e-05 && ir.LambdaA < 0.99999 && ir.LambdaB > 1e-05 && ir.LambdaB < 0.99999))
					{
						continue;
					}
					railClampPositions.Add(new Vector3(ir.Intersection2, z));
				}
			}
		}

		/// <summary>
		/// With no profiles at all the previous values are kept; otherwise all four are reset to 0
		/// and stay 0 when no matching profile flag is set.
		/// </summary>
		public void ComputeRealValues()
		{
			if (profileAxesH.Count == 0 && profileAxesV.Count == 0)
			{
				return;
			}

			realMidSpan = 0;
			realMidSpanC = 0;
			realOverhang = 0;
			realOverhangC = 0;

			// The horizontal-bottom flag is checked first, so it wins when both bottom flags are
			// set.
			if (roofMountingData.IsProfileHorizontalBottom)
			{
				devComputeValues(profileAxesH, anchorPositions, out realMidSpan, out realOverhang);
			}
			else if (roofMountingData.IsProfileVerticalBottom)
			{
				devComputeValues(profileAxesV, anchorPositions, out realMidSpan, out realOverhang);
			}

			// Crossing values need both directions; the top profile is measured where the other
			// profiles cross it.
			if (profileAxesH.Count == 0 || profileAxesV.Count == 0)
			{
				return;
			}
			if (roofMountingData.IsProfileHorizontalTop)
			{
				devComputeValues(profileAxesH, profileAxesV, out realMidSpanC, out realOverhangC);
			}
			else if (roofMountingData.IsProfileVerticalTop)
			{
				devComputeValues(profileAxesV, profileAxesH, out realMidSpanC, out realOverhangC);
			}
		}

		#endregion

		#region internal methods

		/// <summary>
		/// The one way besides the first constructor to set the mounting data, as needed for copied
		/// or deserialized instances.
		/// </summary>
		internal void devSetMountingData(RoofMountingData value) => roofMountingData = value;

		#endregion

		#region private methods

		/// <summary>
		/// Clears each destination list and adds this object's entries, then copies the four
		/// doubles; a null destination is ignored.
		/// </summary>
		private void devCopyValuesTo(RoofMountingResult destination)
		{
			if (destination == null)
			{
				return;
			}
			destination.profileAxesH.Clear();
			destination.profileAxesH.AddRange(profileAxesH);
			destination.profileAxesHLower.Clear();
			destination.profileAxesHLower.AddRange(profileAxesHLower);
			destination.profileAxesV.Clear();
			destination.profileAxesV.AddRange(profileAxesV);
			destination.anchorPositions.Clear();
			destination.anchorPositions.AddRange(anchorPositions);
			destination.endClampPositions.Clear();
			destination.endClampPositions.AddRange(endClampPositions);
			destination.midClampPositions.Clear();
			destination.midClampPositions.AddRange(midClampPositions);
			destination.railClampPositions.Clear();
			destination.railClampPositions.AddRange(railClampPositions);
			destination.realMidSpan = realMidSpan;
			destination.realMidSpanC = realMidSpanC;
			destination.realOverhang = realOverhang;
			destination.realOverhangC = realOverhangC;
		}

		/// <summary>
		/// Picks rafters for vertical profiles: one near each side of the area, then intermediate
		/// ones so no gap exceeds MaxAnchorDistanceHori where rafters allow, and appends their axes
		/// left to right to profileV.
		/// </summary>
		private static void devComputeRafter(Poly2 mountingArea, BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps, Line3List localRafters, Line3List profileV)
		{
			if (mountingArea == null || !mountingArea.IsValid)
			{
				return;
			}

			BBox2 areaBbox = mountingArea.Tag as BBox2;
			if (areaBbox == null)
			{
				areaBbox = mountingArea.GetBBox();
				mountingArea.Tag = areaBbox;
			}

			// The side rafters are searched inside a window of MaxExtensionHori width that starts
			// MinExtensionHori in from each side of the bounding box.
			double searchRangeStart = areaBbox.min.x + plantProps.MountingData.MinExtensionHori;
			double searchRangeEnd = areaBbox.max.x - plantProps.MountingData.MinExtensionHori;
			double maxExt = plantProps.MountingData.MaxExtensionHori;
			double zd = -0.5 * panelProps.Depth - plantProps.MountingData.ProfileHeightH - 0.5 * plantProps.MountingData.ProfileHeightV;
			Line3 rafterL = devChooseRafter(localRafters, searchRangeStart, searchRangeStart + maxExt);
			Line3 rafterR = devChooseRafterR(localRafters, searchRangeEnd - maxExt, searchRangeEnd);

			// If either side has no rafter, nothing is added.
			if (rafterL == null || rafterR == null)
			{
				return;
			}
			profileV.Add(devCreateFinalRafterLine(rafterL, mountingArea, plantProps.MountingData, areaBbox, zd));

			searchRangeStart = rafterL.p1.x;
			searchRangeEnd = rafterR.p1.x;

			// Each step moves the start to the chosen rafter; the loop stops when the rest fits
			// within one anchor distance or no rafter qualifies.
			while (searchRangeEnd - searchRangeStart > plantProps.MountingData.MaxAnchorDistanceHori)
			{
				Line3 temp = devChooseRafterEx(localRafters, searchRangeStart, searchRangeStart + plantProps.MountingData.MaxAnchorDistanceHori);
				if (temp == null)
				{
					break;
				}
				searchRangeStart = temp.p1.x;
				profileV.Add(devCreateFinalRafterLine(temp, mountingArea, plantProps.MountingData, areaBbox, zd));
			}

			profileV.Add(devCreateFinalRafterLine(rafterR, mountingArea, plantProps.MountingData, areaBbox, zd));
		}

		/// <summary>
		/// Returns the rafter with the largest p1.x in [start, end], ends matched with NearEqual;
		/// if none, the rightmost one at or left of start; null for an empty list. Example: rafters
		/// at 0.1, 0.7 and 1.3 with window 0.2 to 0.8 give 0.7.
		/// </summary>
		private static Line3 devChooseRafter(Line3List list, double start, double end)
		{
			Line3 currentRafter = null;
			// Starts below every candidate, since candidates are at least about start.
			double curX = start - 1;
			foreach (Line3 line in list)
			{
				if (line.p1.x <= start && !Util.NearEqual(line.p1.x, start))
				{
					continue;
				}
				if (line.p1.x >= end && !Util.NearEqual(line.p1.x, end))
				{
					continue;
				}

				if (line.p1.x <= curX)
				{
					continue;
				}

				currentRafter = line;
				curX = line.p1.x;
			}

			if (currentRafter == null)
			{
				curX = double.MinValue;
				foreach (Line3 line in list)
				{
					if (line.p1.x >= start && !Util.NearEqual(line.p1.x, start))
					{
						continue;
					}
					if (line.p1.x <= curX)
					{
						continue;
					}

					currentRafter = line;
					curX = line.p1.x;
				}
			}
			return currentRafter;
		}

		/// <summary>
		/// Mirror of devChooseRafter: the smallest p1.x in the window, else the leftmost rafter at
		/// or right of end.
		/// </summary>
		private static Line3 devChooseRafterR(Line3List list, double start, double end)
		{
			Line3 currentRafter = null;
			double curX = end + 1;
			foreach (Line3 line in list)
			{
				if (line.p1.x <= start && !Util.NearEqual(line.p1.x, start))
				{
					continue;
				}
				if (line.p1.x >= end && !Util.NearEqual(line.p1.x, end))
				{
					continue;
				}

				if (line.p1.x >= curX)
				{
					continue;
				}

				currentRafter = line;
				curX = line.p1.x;
			}

			if (currentRafter == null)
			{
				curX = double.MaxValue;
				foreach (Line3 line in list)
				{
					if (line.p1.x <= end && !Util.NearEqual(line.p1.x, end))
					{
						continue;
					}
					if (line.p1.x >= curX)
					{
						continue;
					}

					currentRafter = line;
					curX = line.p1.x;
				}
			}
			return currentRafter;
		}

		/// <summary>
		/// Returns the rightmost rafter strictly inside (start, end) and beyond the first fifth of
		/// the window, or null. Example: start 0.7 and end 1.7 need x above 0.9, so rafters at 1.3
		/// and 1.9 give 1.3.
		/// </summary>
		private static Line3 devChooseRafterEx(Line3List list, double start, double end)
		{
			Line3 currentRafter = null;
			double curX = start + 0.2 * (end - start);
			foreach (Line3 line in list)
			{
				if (line.p1.x <= start || Util.NearEqual(line.p1.x, start))
				{
					continue;
				}
				if (line.p1.x >= end || Util.NearEqual(line.p1.x, end))
				{
					continue;
				}

				if (line.p1.x <= curX)
				{
					continue;
				}

				currentRafter = line;
				curX = line.p1.x;
			}
			return currentRafter;
		}

		private static Line3 devCreateFinalRafterLine(Line3 rafter, Poly2 mountingArea, RoofMountingData roofMountingData, BBox2 areaBbox, double zd)
		{
			if (rafter == null || mountingArea == null || roofMountingData == null || areaBbox == null)
			{
				return null;
			}

			// A line at the rafter's x spanning the whole bounding box height is clipped to the
			// polygon.
			Line2 mountingArea2dLine = new Line2(rafter);
			mountingArea2dLine.p1.y = areaBbox.min.y;
			mountingArea2dLine.p2.y = areaBbox.max.y;
			if (!mountingArea.ClipLine(mountingArea2dLine))
			{
				// When clipping fails, the y range is taken from the area edge that
				// GetLinesInDirection and GetNearestLine select near the line's 0.5 point; with
				// none found the full box height stays.
				Line2List mountingArea2dLines = mountingArea.GetEdges().GetLinesInDirection(mountingArea2dLine, true);
				if (mountingArea2dLines != null)
				{
					Line2 lineNearToMountingArea2d = mountingArea2dLines.GetNearestLine(mountingArea2dLine.CreateCollinearPointEx(0.5));
					if (lineNearToMountingArea2d != null)
					{
						mountingArea2dLine.p1.y = Util.Min(lineNearToMountingArea2d.p1.y, lineNearToMountingArea2d.p2.y);
						mountingArea2dLine.p2.y = Util.Max(lineNearToMountingArea2d.p1.y, lineNearToMountingArea2d.p2.y);
					}
				}
				// otherwise leave it like it is
			}

			Line3 result = new Line3(mountingArea2dLine);
			// p1 holds the lower y, so the axis grows by ExtensionVert at both ends.
			result.p1.y -= roofMountingData.ExtensionVert;
			result.p1.z = zd;
			result.p2.y += roofMountingData.ExtensionVert;
			result.p2.z = zd;
			// The Tag ties the axis to its area for the filter in ComputeHorizontalAxes.
			result.Tag = mountingArea;
			
			return result;
		}

		/// <summary>
		/// Walks the row's columns from x, opening a run at a field that has a module with its
		/// center inside the area and closing it at the next field that fails.
		/// </summary>
		private static Line3List devCreateHorizontalProfileLines(BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps, Poly2 mountingArea, int y, double x)
		{
			if (plantProps == null || panelProps == null || mountingArea == null)
			{
				return null;
			}

			Line3List result = null;
			Line3 currentProfile = null;
			double curX = x;
			double modWidth = panelProps.Width;
			for (int xpos = 0; xpos < plantProps.CountX; xpos++)
			{
				Vector2 centerGridField = plantProps.GetGridFieldCenter(panelProps, xpos, y);
				if (plantProps.GridFieldHasModule(xpos, y) && mountingArea.IsPointInside(centerGridField))
				{
					if (currentProfile == null)
					{
						currentProfile = new Line3(curX, 0, 0, curX, 0, 0) { Tag = mountingArea };
					}
				}
				else
				{
					if (currentProfile != null)
					{
						// The run closes one gap before the first field that breaks it, at the
						// previous module's right edge.
						currentProfile.p2.x = curX - plantProps.DistanceX;
						if (result == null)
						{
							result = new Line3List();
						}
						result.Add(currentProfile);
						currentProfile = null;
					}
				}
				// No gap is added after the last column, so a run reaching the end closes at the
				// last module's right edge. Example: width 1, DistanceX 0.02, start -1.52, modules
				// in columns 0 and 1 only give a run from -1.52 to 0.50.
				curX += modWidth;
				if (xpos < plantProps.CountX - 1)
				{
					curX += plantProps.DistanceX;
				}
			}

			if (currentProfile != null)
			{
				currentProfile.p2.x = curX;
				if (result == null)
				{
					result = new Line3List();
				}
				result.Add(currentProfile);
			}

			return result;
		}

		/// <summary>
		/// For each profile, gathers the anchors lying on it, takes the largest overhang and span
		/// over all profiles; profiles without such anchors add nothing, and a single anchor gives
		/// only an overhang.
		/// </summary>
		private static void devComputeValues(Line3List profileList, Vector3List anchorList, out double maxMidSpan, out double maxOverhang)
		{
			maxMidSpan = 0;
			maxOverhang = 0;
			foreach (Line3 l3d in profileList)
			{
				Line2 l2d = new Line2(l3d);
				List<double> anchorLambdas = new List<double>();
				foreach (Vector3 anchor3d in anchorList)
				{
					Vector2 anchor2d = new Vector2(anchor3d);
					if (l2d.GetLocation(anchor2d, 1e-05) != Util.VectorSide.On)
					{
						continue;
					}
					double lambda = 0.0;
					if (!l2d.OnLineSegment(anchor2d, 1e-05, ref lambda))
					{
						continue;
					}
					// Anchors at either end of the profile are ignored, so they count neither as
					// span ends nor as zero overhangs.
					if (Util.NearZero(lambda) || Util.NearEqual(lambda, 1))
					{
						continue;
					}
					anchorLambdas.Add(lambda);
				}
				anchorLambdas.Sort();
				double profileLength = l2d.Length;

				for (int i = 0; i < anchorLambdas.Count; i++)
				{
					// The first and last anchors give the overhang to the nearer profile end.
					// Each anchor but the last gives the span to the next. Example: length 4, lambdas 0.1,
					// 0.4, 0.7, 0.95 gives overhangs 0.4 and 0.2, spans 1.2, 1.2 and 1.0, so the
					// maximum span is 1.2.
					if (i == 0 || i >= anchorLambdas.Count - 1)
					{
						double distance;
						if (anchorLambdas[i] < 0.5)
						{
							distance = anchorLambdas[i] * profileLength;
						}
						else
						{
							distance = (1 - anchorLambdas[i]) * profileLength;
						}
						maxOverhang = Util.Max(maxOverhang, distance);
					}

					if (i < anchorLambdas.Count - 1)
					{
						double curMidLen = (anchorLambdas[i + 1] - anchorLambdas[i]) * profileLength;
						maxMidSpan = Util.Max(maxMidSpan, curMidLen);
					}
				}
			}
		}

		/// <summary>
		/// Same measurement as the anchor overload, with the points where the other profiles cross
		/// this one used as anchors.
		/// </summary>
		private static void devComputeValues(Line3List profileList, Line3List otherProfileList, out double maxMidSpan, out double maxOverhang)
		{
			maxMidSpan = 0;
			maxOverhang = 0;
			foreach (Line3 lc3d in profileList)
			{
				Line2 lc2d = new Line2(lc3d);
				Vector2List intersectionPoints = new Vector2List();
				foreach (Line3 lo3d in otherProfileList)
				{
					Line2 lo2d = new Line2(lo3d);
					IntersectionResult ir = lc2d.Intersection(lo2d);
					// Crossings are kept with both parameters within [0, 1]; those at this
					// profile's ends are then dropped by the check below.
					if (!ir.IsIntersecting || ir.LambdaA < 0 || ir.LambdaA > 1 || ir.LambdaB < 0 || ir.LambdaB > 1)
					{
						continue;
					}
					intersectionPoints.Add(ir.Intersection2);
				}

				List<double> ipLambdas = new List<double>();
				foreach (Vector2 v2d in intersectionPoints)
				{
					if (lc2d.GetLocation(v2d, 1e-05) != Util.VectorSide.On)
					{
						continue;
					}
					double lambda = 0.0;
					if (!lc2d.OnLineSegment(v2d, 1e-05, ref lambda))
					{
						continue;
					}
					if (Util.NearZero(lambda) || Util.NearEqual(lambda, 1))
					{
						continue;
					}
					ipLambdas.Add(lambda);
				}
				ipLambdas.Sort();
				double profileLength = lc2d.Length;
				for (int i = 0; i < ipLambdas.Count; i++)
				{
					if (i == 0 || i >= ipLambdas.Count - 1)
					{
						double distance;
						if (ipLambdas[i] < 0.5)
						{
							distance = ipLambdas[i] * profileLength;
						}
						else
						{
							distance = (1 - ipLambdas[i]) * profileLength;
						}
						maxOverhang = Util.Max(maxOverhang, distance);
					}

					if (i < ipLambdas.Count - 1)
					{
						double curMidLen = (ipLambdas[i + 1] - ipLambdas[i]) * profileLength;
						maxMidSpan = Util.Max(maxMidSpan, curMidLen);
					}
				}
			}
		}

		#endregion

	}
}
