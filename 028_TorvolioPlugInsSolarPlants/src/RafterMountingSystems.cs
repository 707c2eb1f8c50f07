/*
 * Lays out rafter-anchored mounting profiles for a roof solar plant and writes them, with their
 * anchors, into the shared mountingResult. The layout variant is picked from the configured
 * profile direction and from which of the two profile types mountingData holds. The single
 * instance comes from Instance, and InitializeContext must run first, because roofSolarProps is
 * read by nearly every later step. ComputeMountingResult resets the real anchor distances, and
 * SetOverhangInfo then raises them to the widest anchor gap it sees. The two-layer variants build
 * a table of per-grid-field axes, adjust the fields at gaps and edges, and merge the axes into
 * anchored lines and cross profiles.
 */
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Plants;
using System;
using System.Collections.Generic;
using System.Linq;


namespace Torvolio.PlugIns.SolarPlants
{
	public class RafterMountingSystems : BaseRafterMountingSystems
	{
		#region Variables
		/// <summary>
		/// Only taken while instance is still null, so the second null check inside the lock stops
		/// two threads from each creating an instance.
		/// </summary>
		private static readonly object lockObject = new object();
		private static RafterMountingSystems instance = null;
		/// <summary>
		/// Stored by InitializeContext; SystemType, ComputeMountingResult, ComputePlantBounds and
		/// SetOverhangInfo dereference it, so calling them earlier throws.
		/// </summary>
		private BaseRoofSolarPlantProperties roofSolarProps;
		#endregion Variables
		#region Constructors
		/// <summary>
		/// Kept non-public because Instance refuses to build the object when GetConstructors, which
		/// lists only public constructors, finds any.
		/// </summary>
		protected RafterMountingSystems() { }
		#endregion Constructors

		#region Properties
		/// <summary>
		/// True once every piece of base state the computations dereference has been set.
		/// </summary>
		internal bool IsValid
		{
			get
			{
				return panelProps != null && plantProps != null && rafterAxes != null && mountingData != null && mountingResult != null;
			}
		}

		/// <summary>
		/// Horizontal direction with no ProfileV gives Horizontal even if ProfileH is also missing;
		/// Horizontal direction with only ProfileV set matches no branch and yields Undefined.
		/// </summary>
		protected override MountingSystemType SystemType
		{
			get
			{
				if ((roofSolarProps.ProfileDirection == MountingDirection.Horizontal) && mountingData.ProfileV == null)
					return MountingSystemType.Horizontal;
				else if ((roofSolarProps.ProfileDirection == MountingDirection.Vertical) && mountingData.ProfileH == null)
					return MountingSystemType.Vertical;
				else if ((roofSolarProps.ProfileDirection == MountingDirection.Horizontal) && mountingData.ProfileH != null && mountingData.ProfileV != null)
					return MountingSystemType.HorizontalWithCross;
				else if ((roofSolarProps.ProfileDirection == MountingDirection.Vertical) && mountingData.ProfileH != null && mountingData.ProfileV != null)
					return MountingSystemType.VerticalWithCross;
				else
					return MountingSystemType.Undefined;
			}
		}
		#endregion Properties
		public void InitializeContext(BaseSolarPanelProperties solarPanelProps, BaseSolarPlantProperties solarPlantProps, BaseRoofSolarPlantProperties roofSolarProfileProps, Line3List localRafterAxes, double plantDepthOffset)
		{
			base.InitializeContext(solarPanelProps, solarPlantProps, roofSolarProfileProps, localRafterAxes, plantDepthOffset);
			roofSolarProps = roofSolarProfileProps;
		}

		public override void ComputeMountingResult(Poly2 currentMountingArea)
		{
			// The base computation runs first, so mountingArea, areaBounds and plantBounds are in
			// place before the variant-specific steps use them.
			base.ComputeMountingResult(currentMountingArea);

			ComputePlantBounds();

			roofSolarProps.UpdateProperties(panelProps, plantProps, true);
			// Both are reset to zero because SetOverhangInfo only ever raises them, so without the
			// reset a previous run's larger gap would remain.
			roofSolarProps.RealAnchorDistanceLower = 0;
			roofSolarProps.RealAnchorDistanceUpper = 0;

			switch (SystemType)
			{
				case MountingSystemType.Horizontal:
					HorizontalMounted();
					break;
				case MountingSystemType.Vertical:
					StandardVerticalMounted(0.5, mountingData.MaxAnchorDistanceVert);
					break;
				case MountingSystemType.HorizontalWithCross:
					TwoLayerHorizontalMounted();
					break;
				case MountingSystemType.VerticalWithCross:
					TwoLayerVerticalMounted();
					break;
				default:
					// An Undefined system only logs, and mountingResult keeps whatever the base
					// computation put there.
					Logging.Log(this, "Mounting system not implemented.");
					break;
			}
		}

		public void ComputeModuleClampPositions()
		{
			// For example, Depth 0.04, offset 0, AnchorHeight 0.1 and construction depth 0.08 give
			// -0.04 + 0.1 + 0.08 = 0.14.
			double bottomProfileY = -panelProps.Depth - parentDepthOffset + mountingData.AnchorHeight + mountingData.MountingConstructionDepth;

			// Horizontal and VerticalWithCross clamp onto ProfileAxesH, which in the cross case
			// holds the merged module profiles that TwoLayerVerticalMounted adds last.
			switch (SystemType)
			{
				case MountingSystemType.Horizontal:
				case MountingSystemType.VerticalWithCross:
					ComputeModuleClampsHori(bottomProfileY, mountingResult.ProfileAxesH);
					break;
				case MountingSystemType.Vertical:
				case MountingSystemType.HorizontalWithCross:
					ComputeModuleClampsVert(bottomProfileY);
					break;
				default:
					Logging.Log(this, "ModuleClamps computation not implemented.");
					break;
			}
		}
		#region Functionality
		#region Singleton Implementation
		internal static RafterMountingSystems Instance
		{
			get
			{
				// The reflection check throws if a public constructor exists; CreateInstance with
				// true then calls the protected one.
				if (instance == null)
					lock (lockObject)
						if (instance == null)
						{
							var type = typeof(RafterMountingSystems);
							if (type.GetConstructors().Length != 0)
								throw new BaseInvalidOperationException(string.Format("{0} has at least one accessible constructor! This makes singleton behavior impossible.", type.Name));
							instance = (RafterMountingSystems)Activator.CreateInstance(type, true);
						}

				return instance;
			}
		}
		#endregion Singleton Implementation
		protected override void ComputePlantBounds()
		{
			base.ComputePlantBounds();

			// With a bottom vertical profile and horizontal cross profiles, the bounds shift right
			// onto the first rafter, in list order, that starts right of them; min.x 0.3 with
			// rafters at 0.2 and 0.9 moves by 0.6 to 0.9.
			if (roofSolarProps is RoofMountingProfileSystemProperties && mountingData.IsProfileVerticalBottom &&
				((RoofMountingProfileSystemProperties)roofSolarProps).CrossProfileDirection == MountingDirection.Horizontal)
				for (int i = 0; i < rafterAxes.Count; i++)
					if (rafterAxes[i].p1.x > plantBounds.min.x)
					{
						plantBounds.Translate(rafterAxes[i].p1.x - plantBounds.min.x, 0);
						break;
					}
		}
		#region Horizontal
		private void HorizontalMounted()
		{
			// Without an area nothing is anchored and mountingResult stays as the base left it.
			if (mountingArea == null || areaBounds == null)
				return;

			StandardHorizontalMounted(0.5, mountingData.MaxAnchorDistanceHori, -1);
		}
		#endregion Horizontal

		/// <summary>
		/// Sorts the caller's list in place, then takes the largest gap between neighbours;
		/// positions 0.2, 1.4, 2.0 give gaps 1.2 and 0.6, so an upper value of 1.0 becomes 1.2.
		/// </summary>
		protected override void SetOverhangInfo(bool lowerLayer, List<double> anchorPositions, double firstPos, double lastPos, double offset)
		{
			// An empty list leaves the stored distances unchanged; a single position yields a gap
			// of 0 and so changes nothing either.
			if (anchorPositions.Count == 0)
				return;

			anchorPositions.Sort();
			double maxDistance = 0;
			for (int i = 0; i < anchorPositions.Count - 1; i++)
			{
				double p1 = anchorPositions[i];
				if (Util.Abs(anchorPositions[i + 1] - p1) > maxDistance)
					maxDistance = Util.Abs(anchorPositions[i + 1] - p1);
			}

			if (lowerLayer)
			{
				if (roofSolarProps.RealAnchorDistanceLower < maxDistance)
					roofSolarProps.RealAnchorDistanceLower = maxDistance;
			}
			else
			{
				if (roofSolarProps.RealAnchorDistanceUpper < maxDistance)
					roofSolarProps.RealAnchorDistanceUpper = maxDistance;
			}
		}

		/// <summary>
		/// At least two rafters are required; fewer leaves the result without a cross layout.
		/// </summary>
		private void TwoLayerHorizontalMounted()
		{
			if (mountingArea == null || areaBounds == null || rafterAxes.Count < 2)
				return;

			double baseY = -(0.5 * panelProps.Depth) - parentDepthOffset;
			double plantHeight = plantProps.GetRealPlantHeight(panelProps);
			double anchorY = baseY + mountingData.AnchorHeight;
			// With height 5, MinExtensionVert 0.1, MaxExtensionVert 0.4 and MaxAnchorDistanceVert
			// 1.2, both counts are ceil(4.8/1.2) = ceil(4.2/1.2) = 4, so minExt is 0.2.
			int maxRows = (int)Math.Ceiling((plantHeight - 2 * mountingData.MinExtensionVert) / mountingData.MaxAnchorDistanceVert);
			int minRows = (int)Math.Ceiling((plantHeight - 2 * mountingData.MaxExtensionVert) / mountingData.MaxAnchorDistanceVert);
			double minExt = maxRows > minRows ? mountingData.MaxExtensionVert : mountingData.MaxExtensionVert / 2;

			double maxDist = mountingData.MaxAnchorDistanceVert;
			// Offset between a field edge and the first or last axis placed from it.
			double distY = mountingData.MaxExtensionVert - mountingData.MinExtensionVert;
			List<List<PlantGridField>> plantFields = new List<List<PlantGridField>>(plantProps.CountY);
			// Minimums start at the counts and maximums at 0, so the first module cell sets both
			// and the range ends as the bounding box of the cells that hold modules.
			int minX = plantProps.CountX, minY = plantProps.CountY;
			int maxX = 0, maxY = 0;
			for (int i = 0; i < plantProps.CountX; i++)
			{
				var fields = new List<PlantGridField>(plantProps.CountX);
				for (int j = 0; j < plantProps.CountY; j++)
				{
					if (plantProps.GridFieldHasModule(i, j))
					{
						if (minX > i)
							minX = i;
						if (minY > j)
							minY = j;
						if (maxX < i)
							maxX = i;
						if (maxY < j)
							maxY = j;
					}
					fields.Add(new PlantGridField(i, j));
				}
				plantFields.Add(fields);
			}

			double minX2 = plantProps.GetGridFieldCenter(panelProps, minX, minY).x - panelProps.Width / 2;
			double maxX2 = minX2 + panelProps.Width + plantProps.DistanceX;
			double dist;
			GetRafterPositions(minX2, maxX2, mountingData.MaxExtensionHori, out dist);
			// The horizontal anchor step is the largest multiple of the rafter spacing within the
			// limit; spacing 0.8 and limit 2.0 give 1.6, hence MaxExtensionHori 0.4, while spacing
			// 2.5 gives 2.5 and an extension of 0.5.
			double val = mountingData.MaxAnchorDistanceHori / dist;
			if (val < 1)
				val = dist;
			else
				val = dist * Math.Floor(val);

			if (val <= 1)
				mountingData.MaxExtensionHori = 0.15 * val;
			else if (val <= 2)
				mountingData.MaxExtensionHori = 0.25 * val;
			else
				mountingData.MaxExtensionHori = 0.5;

			double startY = - (0.5 * plantHeight) + minExt;
			Line3List profileLines = new Line3List();
			for (int i = minX; i <= maxX; i++)
			{
				for (int j = minY; j <= maxY; j++)
				{
					var field = plantFields[i][j];
					SetNearbyFields(field, plantFields);

					bool hasModule = plantProps.GridFieldHasModule(i, j);
					bool hasLeftField = i > 0 && plantProps.GridFieldHasModule(i - 1, j);
					bool hasRightField = (plantProps.CountX) > (i + 1) && plantProps.GridFieldHasModule(i + 1, j);
					// An upper neighbour counts only if it holds a module and is not listed as
					// invalid.
					bool hasUpFiedl = plantProps.CountY > (j + 1) && plantProps.GridFieldHasModule(i, j + 1) && !FindInvalidField(new[] { i, j + 1 });
					bool hasDownField = j > 0 && plantProps.GridFieldHasModule(i, j - 1);
					// The field spans from its bottom edge up to its top edge plus the row gap.
					double pos1 = plantProps.GetGridFieldCenter(panelProps, i, j).y - panelProps.Height / 2;
					double pos2 = plantProps.GetGridFieldCenter(panelProps, i, j).y + panelProps.Height / 2 + plantProps.DistanceY;
					double xPos1 = plantProps.GetGridFieldCenter(panelProps, i, j).x - panelProps.Width / 2;
					// With Width 1.0 and ratio 0.6, dx2 is 0.2 and dx1 0.8, so open edges of
					// non-top-aligned axes sit 0.2 and 0.8 from the field's left edge.
					double dx1 = mountingData.DistanceRatioHori * panelProps.Width + (panelProps.Width - mountingData.DistanceRatioHori * panelProps.Width) / 2;
					double dx2 = (panelProps.Width - mountingData.DistanceRatioHori * panelProps.Width) / 2;
					double xPos1_ = xPos1;
					if (!hasLeftField)
					{
						if (mountingData.IsProfileTopAligned)
							xPos1_ -= mountingData.ProfileWidthH / 2 + mountingData.MinExtensionHori;
						else
							xPos1_ += dx2;
					}

					double xPos2;
					if (!hasRightField && !mountingData.IsProfileTopAligned)
						xPos2 = xPos1 + dx1;
					else
						xPos2 = xPos1 + panelProps.Width + plantProps.DistanceX;
					// The lowest row seeds the axis column at pos1 + distY; startY then carries
					// upward through the column's rows.
					if (j == minY)
					{
						startY = pos1 + distY;
						field.AddAxis(new Line3(xPos1_, startY, anchorY, xPos2, startY, anchorY), !hasModule);
					}

					// Axes are stepped every maxDist while they stay inside the field.
					while (startY + maxDist <= pos2)
					{
						startY += maxDist;
						field.AddAxis(new Line3(xPos1_, startY, anchorY, xPos2, startY, anchorY), !hasModule);
					}

					if (j == maxY)
					{
						// With pos2 5.0, distY 0.3, startY 4.0 and maxDist 1.2, dif is 0.7, at
						// least half a step, so the closing axis goes to 4.7; below half a step it
						// goes to pos2 - MinExtensionVert.
						double dif = pos2 - distY - startY;
						if (dif > 0)
						{
							startY = dif < maxDist / 2 ? pos2 - mountingData.MinExtensionVert : pos2 - distY;
							field.AddAxis(new Line3(xPos1_, startY, anchorY, xPos2, startY, anchorY), !hasModule);
						}
					}

					// A field with an empty field below needs its own bottom axis, inserted at
					// index 0 so the axes stay ordered by y.
					if ((j != minY) && !hasDownField && hasModule)
					{
						double v = pos1 + distY;
						if (field.Axes.Count == 0 || field.Axes[0].p1.y > v)
						{
							double newY = field.Axes.Count > 0  && field.Axes[0].p1.y - v < maxDist / 2 ? pos1 + mountingData.MinExtensionVert : pos1 + mountingData.MaxExtensionVert - mountingData.MinExtensionHori;
							// If the lower field's last axis reaches within 0.1 of this edge, its
							// y is reused so axes line up, provided there is no right neighbour or
							// one of the next four columns below is non-virtual, and the aligned
							// axis passes FindInvalidAxis.
							if ((plantFields[i][j - 1].Axes.Count > 0) && plantFields[i][j - 1].LastAxis.p1.y > pos1 - 0.1)
							{
								bool addDown = !hasRightField;
								if (!addDown)
									for (int k = 1; k < 5; k++)
									{
										if ((k + i) > maxX)
											break;
										if (!plantFields[i + k][j - 1].IsVirtual)
										{
											addDown = true;
											break;
										}
									}
								if (addDown)
								{
									Line3 testAxis = new Line3(xPos1_, plantFields[i][j - 1].LastAxis.p1.y, anchorY, xPos2, plantFields[i][j - 1].LastAxis.p1.y, anchorY);
									if (!FindInvalidAxis(testAxis, i, j, true))
									{
										newY = plantFields[i][j - 1].LastAxis.p1.y;
									}
								}
							}
							field.Axes.Insert(0, new Line3(xPos1_, newY, anchorY, xPos2, newY, anchorY));
						}
					}
					// A field with an empty field above needs a top axis when none exists or the
					// last one stops short of pos2 - distY.
					if ((j != maxY) && !hasUpFiedl && hasModule)
					{
						double maxY_ = 0;
						if (field.Axes.Count > 0)
							maxY_ = pos2 - distY - field.LastAxis.p1.y;
						if (field.Axes.Count == 0 || maxY_ > 0)
						{
							
							double newY = maxY_ > maxDist / 2 ? pos2 - distY : pos2 - mountingData.MinExtensionVert;
							bool addUp = false;
							double newY_ = newY;
							// The previous field's last axis is reused if it lies at or above
							// newY, with a 1e-5 tolerance; otherwise one more step is taken when
							// it fits below pos2 + 0.1 and a module sits above within the next
							// four columns.
							if (field.LastFieldX != null && field.LastFieldX.LastAxis != null && field.LastFieldX.LastAxis.p1.y - newY > -0.00001)
							{
								newY_ = field.LastFieldX.LastAxis.p1.y;
								addUp = true;
							}
							if (!addUp && startY + maxDist < pos2 + 0.1)
							{
								for (int k = 1; k < 5; k++)
								{
									if ((k + i) > maxX)
										break;
									if (plantProps.GridFieldHasModule(i + k, j + 1))
									{
										addUp = true;
										newY_ = startY + maxDist;
										break;
									}
								}
							}
							if (addUp)
							{
								Line3 testAxis = new Line3(xPos1_, newY_, anchorY, xPos2, newY_, anchorY);
								if (!FindInvalidAxis(testAxis, i, j, true))
								{
									newY = newY_;
								}
							}
							field.Axes.Add(new Line3(xPos1_, newY, anchorY, xPos2, newY, anchorY));
						}
					}
					// Fields on an open side are checked against the rafters; a failure on either
					// side clears hasModule and the field becomes virtual.
					if ((!hasLeftField || !hasRightField) && hasModule)
					{
						if (!hasLeftField)
							hasModule = FindInvalidPositionsH(rafterAxes, field.Axes, i, j, mountingData.MaxExtensionHori, true);
						if (!hasRightField)
							hasModule &= FindInvalidPositionsH(rafterAxes, field.Axes, i, j, mountingData.MaxExtensionHori, false);
					}

					field.IsVirtual = !hasModule;

					profileLines.AddRange(AddVerticalModuleProfiles(field, i, j, anchorY, pos1, pos2));
				}
			}

			// Field axes are merged into horizontal lines, which AddAnchorsHorizontalAndAxes
			// anchors using the horizontal extension derived above.
			AddAnchorsHorizontalAndAxes(MergeAxes(plantFields, false), baseY, 1, mountingData.MaxExtensionHori, false);

			profileLines = Line3List.MergeLines(profileLines, true, true);

			foreach (var line in profileLines)
				mountingResult.ProfileAxesV.Add(new Line3(line));

			// For each vertical profile, the y of every horizontal axis that crosses it is
			// collected as an anchor position for the upper layer.
			foreach (var anchorLine in mountingResult.ProfileAxesV)
			{
				List<double> anchorPoss = new List<double>();
				foreach (var myLine in mountingResult.ProfileAxesH)
				{
					if (myLine.p1.y >= anchorLine.p1.y && myLine.p1.y <= anchorLine.p2.y &&
						myLine.p1.x <= anchorLine.p1.x && myLine.p2.x >= anchorLine.p1.x)
					{
						anchorPoss.Add(myLine.p1.y);
					}
				}
				SetOverhangInfo(false, anchorPoss, anchorLine.p1.y, anchorLine.p2.y, offset: mountingData.ProfileWidthV / 2);
			}
		}

		private void TwoLayerVerticalMounted()
		{
			if (mountingArea == null || areaBounds == null)
				return;

			double baseY = -(0.5 * panelProps.Depth) - parentDepthOffset;
			double anchorY = baseY + mountingData.AnchorHeight;
			double distY = mountingData.MaxExtensionVert - mountingData.MinExtensionVert;

			// Rounded x positions of the rafters chosen to carry anchors; rounding lets Contains
			// match recomputed positions.
			List<double> add = new List<double>();
			if (plantProps.CountX == 0 || plantProps.CountY == 0)
				return;

			int minX = plantProps.CountX, minY = plantProps.CountY;
			int maxX = 0, maxY = 0;

			List<List<PlantGridField>> plantFields = new List<List<PlantGridField>>(plantProps.CountX);
			Line3List profileLines = new Line3List();
			for (int i = 0; i < plantProps.CountX; i++)
			{
				var fields = new List<PlantGridField>(plantProps.CountX);
				for (int j = 0; j < plantProps.CountY; j++)
				{
					if (plantProps.GridFieldHasModule(i, j))
					{
						if (minX > i)
							minX = i;
						if (minY > j)
							minY = j;
						if (maxX < i)
							maxX = i;
						if (maxY < j)
							maxY = j;
					}

					fields.Add(new PlantGridField(i, j));
				}
				plantFields.Add(fields);
			}

			double minX2 = plantProps.GetGridFieldCenter(panelProps, minX, minY).x - panelProps.Width / 2;
			double maxX2 = plantProps.GetGridFieldCenter(panelProps, maxX, 0).x + panelProps.Width / 2;
			double dist2;
			var rafters = GetRafterPositions(minX2, maxX2, mountingData.MaxExtensionHori, out dist2);
			if (rafters.Count == 0)
				return;
			// Every val-th rafter carries an anchor; limit 2.0 with spacing 0.7 gives floor(2.857)
			// = 2, and a ratio below 1 still yields 1.
			int val = (int)Math.Floor(mountingData.MaxAnchorDistanceHori / dist2);
			if (val < 1)
				val = 1;

			// With rafters -0.1, 0.6, 1.3, 2.0, 2.7, left edge 0 and val 2, the first rafter lies
			// outside, so 0.6 is taken, then index 3 gives 2.0 and the last rafter adds 2.7.
			add.Add(Util.Round(rafters[rafters[0] < minX2 && rafters.Count > 1 ? 1 : 0]));
			int j2 = rafters[0] < minX2 ? val + 1 : val;
			while (j2 < rafters.Count)
			{
				if (j2 < (rafters.Count - 1) && !add.Contains(Util.Round(rafters[j2])))
					add.Add(Util.Round(rafters[j2]));
				j2 += val;
			}
			if (!add.Contains(Util.Round(rafters[rafters.Count - 1])))
				add.Add(Util.Round(rafters[rafters.Count - 1]));
			// The gap between the middle anchor rafters sets the overhang and the vertical anchor
			// spacing.
			if (add.Count > 1 && roofSolarProps is RoofMountingProfileSystemProperties)
			{
				// For 0.6, 2.0, 2.7, mid is 1 and the gap 0.7, giving MaxExtensionHori 0.105 and a
				// vertical anchor spacing of 0.7.
				int mid = add.Count == 2 ? 0 : (int)Math.Floor(add.Count / 2.0M);
				double gap = add[mid + 1] - add[mid];
				mountingData.MaxExtensionHori = gap <= 1.0 ? gap * 0.15 : gap <= 2.0 ? gap * 0.25 : gap * 0.5;
				if (gap > 0)
					mountingData.MaxAnchorDistanceVert = gap;
			}

			// Carried across fields and columns, so the right-edge check compares against the last
			// anchor placed anywhere so far.
			double lastAnchorPos = 0;
			for (int i = minX; i <= maxX; i++)
			{
				double pos5 = plantProps.GetGridFieldCenter(panelProps, i, minY).x - panelProps.Width / 2;
				double pos6 = pos5 + panelProps.Width + plantProps.DistanceX;
				var curRafters = GetCurrentRafters(pos5, pos6, rafters);

				for (int j = minY; j <= maxY; j++)
				{
					int numAnchh = 0;
					double pos1 = plantProps.GetGridFieldCenter(panelProps, i, j).y - panelProps.Height / 2;
					double pos2 = pos1 + panelProps.Height + plantProps.DistanceY;
					var field = plantFields[i][j];

					bool hasModule = plantProps.GridFieldHasModule(i, j);
					bool hasLeft = i > 0 && plantProps.GridFieldHasModule(i - 1, j);
					bool hasRight = plantProps.CountX > (i + 1) && plantProps.GridFieldHasModule(i + 1, j);

					double startY = pos1;
					double endY = pos2;
					// On a left edge the first rafter anchors, or the second when it lies within
					// distY of the edge; numAnchh then points past the one used.
					if (i == minX || !hasLeft)
					{
						if (curRafters.Count > 1)
						{
							if (curRafters[1] < pos5 + distY)
								numAnchh = 1;
							lastAnchorPos = curRafters[numAnchh++];
							field.AddAxis(new Line3(lastAnchorPos, startY, anchorY, lastAnchorPos, endY, anchorY), !hasModule);
						}
					}
					
					// Chosen anchor rafters inside the column add full-height axes.
					for (int k = numAnchh; k < curRafters.Count && curRafters[k] < pos6; k++)
					{
						if (add.Contains(Util.Round(curRafters[k])))
						{
							numAnchh = k;
							lastAnchorPos = curRafters[numAnchh++];
							field.AddAxis(new Line3(lastAnchorPos, startY, anchorY, lastAnchorPos, endY, anchorY), !hasModule);
						}
					}

					// On a right edge whose last anchor ends more than distY short, the next
					// rafter is used; if none remains the field is marked invalid and virtual, and
					// its profiles are skipped.
					if ((i == maxX || !hasRight) && hasModule && lastAnchorPos < pos6 - distY)
					{
						if (numAnchh >= curRafters.Count)
						{
							AddInvalidField(new[] { i, j });

							field.IsVirtual = true;
							continue;
						}
						field.AddAxis(new Line3(curRafters[numAnchh], startY, anchorY, curRafters[numAnchh], endY, anchorY), !hasModule);
					}

					// An edge axis lying outside the column is tested with FindInvalidAxis, and a
					// hit makes the field virtual.
					if (hasModule && (!hasLeft || !hasRight))
					{
						if (!hasLeft && field.Axes.Count > 0 && field.Axes[0].p1.x < pos5)
							hasModule = !FindInvalidAxis(field.Axes[0], i, j, false);
						if (!hasRight && field.Axes.Count > 0 && field.LastAxis.p1.x > pos6)
							hasModule = !FindInvalidAxis(field.LastAxis, i, j, false);
					}

					field.IsVirtual = !hasModule;

					profileLines.AddRange(AddHorizontalModuleProfiles(field, i, j, anchorY, pos1, pos2));
				}
			}

			Line3List mergedSurface = MergeAxes(plantFields, true);
			// Top-aligned profiles stretch each merged line at both ends by MinExtensionVert plus
			// half the profile width, for example 0.05 + 0.02 = 0.07.
			if (mountingData.IsProfileTopAligned)
			{
				foreach (var line in mergedSurface)
				{
					line.p1.y -= (mountingData.MinExtensionVert + mountingData.ProfileWidthV / 2);
					line.p2.y += (mountingData.MinExtensionVert + mountingData.ProfileWidthV / 2);
				}
			}
			AddAnchorsVerticalAndAxes(mergedSurface, baseY, mountingData.MaxAnchorDistanceVert, false);

			// Merged module profiles are lengthened by MinExtensionHori on each side before being
			// stored.
			var mergedProfiles = Line3List.MergeLines(profileLines, false, true);
			foreach (var line in mergedProfiles)
			{
				line.p1.x -= mountingData.MinExtensionHori;
				line.p2.x += mountingData.MinExtensionHori;
				mountingResult.ProfileAxesH.Add(line);
			}

			// For each horizontal profile, the x of every vertical anchor line crossing its full
			// height is collected, mirroring the horizontal variant.
			foreach (var myLine in mountingResult.ProfileAxesH)
			{
				List<double> anchorPoss = new List<double>();
				foreach (var anchorLine in mountingResult.ProfileAxesV)
				{
					if (anchorLine.p1.x >= myLine.p1.x && anchorLine.p1.x <= myLine.p2.x &&
						anchorLine.p1.y <= myLine.p1.y && anchorLine.p2.y >= myLine.p2.y)
					{
						anchorPoss.Add(anchorLine.p1.x);
					}
				}
				SetOverhangInfo(false, anchorPoss, myLine.p1.x, myLine.p2.x, offset: mountingData.ProfileWidthH / 2);
			}
		}
		#endregion Functionality
	}
}
