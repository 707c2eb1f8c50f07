/*
 * Lays out mounting profiles (rails), roof anchors and module clamps for a grid of solar modules
 * placed over roof rafters, and appends the results to the plant's mounting result.
 * InitializeContext binds the panel and plant properties, the rafter axes and a depth offset.
 * ComputeMountingResult then takes the mounting area, fills in default limits and computes the
 * plant bounds. StandardVerticalMounted and StandardHorizontalMounted build profile axes for each
 * grid field and mark unmountable fields as virtual, then pass the merged axes to the anchor
 * routines, which snap anchors onto rafters. Each newly recorded invalid field index sets
 * NeedRebuild.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Math = Brivelin.CyMath.Util;
namespace Brivelin.CyAEC.Elements.RoofPanels {
	/// <summary>
	/// Holds the context shared by the layout routines. Most members read panelProps, plantProps,
	/// mountingData and mountingResult without null checks, so InitializeContext must run first.
	/// The constructor is protected, so instances come only from derived types.
	/// </summary>
	public class BaseRafterMountingSystems {
		/// <summary>
		/// The profile combinations that SystemType tells apart. Which one applies depends on the
		/// bottom-profile flags and on whether ProfileH and ProfileV are set.
		/// </summary>
		protected enum MountingSystemType {
			StandardHorizontalMounted,
			StandardVerticalMounted,
			CrossRailsHorizontalMounted,
			CrossRailsVerticalMounted,
			AnchorsOnlyHorizontal,
			AnchorsOnlyVertical,
			Unknown
		}
		/// <summary>
		/// AddInvalidField sets this when it records a new invalid field. Nothing in this class
		/// clears it except the NeedRebuild setter.
		/// </summary>
		bool mNeedRebuild = false;

		/// <summary>
		/// Supplies the shared InvalidIndizies list and CalculateOverhang, which
		/// StandardHorizontalMounted uses to recompute the horizontal overhang.
		/// </summary>
		IExtendedPlantProperties mExtendedParent;
		/// <summary>
		/// ComputePlantBounds fills this in. It creates the object only once and reuses it on later
		/// calls.
		/// </summary>
		protected BBox2         plantBounds ;
		protected BaseSolarPanelProperties  panelProps;
		protected BaseSolarPlantProperties  plantProps;
		/// <summary>
		/// Rafter lines in the plant's local frame. GetRafterPositions and GetCurrentPurlinAxes
		/// compare each rafter with its neighbours in list order, so their skip tests expect the
		/// list to be sorted along the compared axis.
		/// </summary>
		protected Line3List     rafterAxes;
		/// <summary>
		/// Subtracted from half the panel depth below the panel to give the z of the profiles.
		/// </summary>
		protected double        parentDepthOffset;

		/// <summary>
		/// Both come from plantProps in InitializeContext. The routines here modify mountingData
		/// and append to the collections of mountingResult, and they never clear those collections.
		/// </summary>
		protected RoofMountingData      mountingData;
		protected RoofMountingResult    mountingResult;

		/// <summary>
		/// Set by ComputeMountingResult. The Standard layout routines return without doing anything
		/// while either of these is still null.
		/// </summary>
		protected Poly2 mountingArea;
		protected BBox2 areaBounds;

		/// <summary>
		/// True only after InitializeContext ran with a plantProps whose MountingData and
		/// MountingResult are both non-null, and with non-null panel properties and rafter axes.
		/// </summary>
		bool IsValid {
			get { return (panelProps != null && plantProps != null && rafterAxes != null && mountingData != null && mountingResult != null); } }

		/// <summary>
		/// The checks run in order and the first match wins. With the horizontal bottom flag set
		/// and ProfileH null, the result is AnchorsOnlyHorizontal even if ProfileV is also null.
		/// With ProfileH set and ProfileV null it is StandardHorizontalMounted. With both profiles
		/// set it is CrossRailsHorizontalMounted. If neither bottom flag is set, the result is
		/// Unknown.
		/// </summary>
		protected virtual MountingSystemType SystemType {
			get {
				if(mountingData.IsProfileHorizontalBottom && mountingData.ProfileH == null) {
					return MountingSystemType.AnchorsOnlyHorizontal;
				}
				if(mountingData.IsProfileVerticalBottom && mountingData.ProfileV == null) {
					return MountingSystemType.AnchorsOnlyVertical;
				}
				if(mountingData.IsProfileHorizontalBottom && mountingData.ProfileV == null) {
					return MountingSystemType.StandardHorizontalMounted;
				}
				if(mountingData.IsProfileVerticalBottom && mountingData.ProfileH == null) {
					return MountingSystemType.StandardVerticalMounted;
				}
				if(mountingData.IsProfileHorizontalBottom && mountingData.ProfileH != null && mountingData.ProfileV != null) {
					return MountingSystemType.CrossRailsHorizontalMounted;
				}
				if(mountingData.IsProfileVerticalBottom && mountingData.ProfileH != null && mountingData.ProfileV != null) {
					return MountingSystemType.CrossRailsVerticalMounted;
				}
				return MountingSystemType.Unknown;
			}
		}

		protected BaseRafterMountingSystems () {		}

		/// <summary>
		/// Must run before ComputeMountingResult. solarPlantProps is dereferenced right away, so a
		/// null value throws here.
		/// </summary>
		public void InitializeContext(BaseSolarPanelProperties solarPanelProps, BaseSolarPlantProperties solarPlantProps,
				IExtendedPlantProperties extPlantProps, Line3List localRafterAxes, double plantDepthOffset) {
			panelProps          = solarPanelProps;
			plantProps          = solarPlantProps;
			mExtendedParent     = extPlantProps;
			rafterAxes          = localRafterAxes;
			parentDepthOffset   = plantDepthOffset;
			mountingData        = plantProps.MountingData;
			mountingResult      = plantProps.MountingResult;
		}

		/// <summary>
		/// Returns silently if the context is incomplete, the area is null or invalid, or there are
		/// no rafters. In that case mountingArea keeps whatever value an earlier call left.
		/// </summary>
		public virtual void ComputeMountingResult(Poly2 currentMountingArea) {
			if(!IsValid || currentMountingArea == null || !currentMountingArea.IsValid || rafterAxes.Count == 0) {
				return;
			}
			mountingArea    = currentMountingArea;

			// The bounding box is cached on the polygon's Tag. A second call with the same polygon
			// reuses it, and a Tag of any other type is replaced.
			areaBounds      = currentMountingArea.Tag as BBox2;
			if(areaBounds == null) {
				areaBounds          = mountingArea.GetBBox();
				mountingArea.Tag    = areaBounds;
			}

			// Limits that are zero or negative are replaced by the defaults 1.0 and 0.2. The
			// defaults are written back into the shared mountingData, so later callers see them
			// too.
			if(mountingData.MaxAnchorDistanceHori < UtilDefines.EPSILON) {
				mountingData.MaxAnchorDistanceHori = 1.0;
			}
			if(mountingData.MaxAnchorDistanceVert < UtilDefines.EPSILON) {
				mountingData.MaxAnchorDistanceVert = 1.0;
			}
			if(mountingData.MaxExtensionHori < UtilDefines.EPSILON) {
				mountingData.MaxExtensionHori = 0.2;
			}
			if(mountingData.MaxExtensionVert < UtilDefines.EPSILON) {
				mountingData.MaxExtensionVert = 0.2;
			}

			ComputePlantBounds();
		}

		/// <summary>
		/// Puts vertical profiles on rafters, field by field. railDistanceRatio is the wanted
		/// distance between a field's two profiles as a fraction of the panel width. Fields are
		/// flagged virtual when their axes hit openings or miss rafters. The axes of non-virtual
		/// fields are merged, and anchors are spaced along them by anchorDistance.
		/// </summary>
		public virtual void StandardVerticalMounted(double railDistanceRatio, double anchorDistance) {
			if(mountingArea == null || areaBounds == null || rafterAxes.Count == 0) {
				return;
			}

			// Example: panel depth 0.04 and depth offset 0.01 give zProfiles = -0.03. Anchors sit
			// AnchorHeight above that.
			double zProfiles     = -0.5 * panelProps.Depth - parentDepthOffset;
			double zAnchors      =   zProfiles + mountingData.AnchorHeight;

			// The grid is indexed [x][y]. Every cell gets a PlantGridField, even cells without a
			// module.
			var allPlantFields = new List<List<PlantGridField>>(plantProps.CountY);
			for(int i = 0; i < plantProps.CountX; ++ i) {
				var tmpFields = new List<PlantGridField>(plantProps.CountX);
				for(int j = 0; j < plantProps.CountY; ++ j) {
					tmpFields.Add(new PlantGridField(i, j));
				}
				allPlantFields.Add(tmpFields);
			}

			for(int i = 0; i < plantProps.CountX; ++ i) {
				for(int j = 0; j < plantProps.CountY; ++ j) {
					var currentField = allPlantFields[i][j];
					if(plantProps.GridFieldHasModule(i, j)) {
						double moduleDepthForAlignment;

						double yMinModule = plantProps.GetGridFieldCenter(panelProps, i, j).y - panelProps.Height  / 2;
						double xMinModule = plantProps.GetGridFieldCenter(panelProps, i, j).x - panelProps.Width   / 2;

						//all rafter in this grid field:
						var    rafterPositions = GetRafterPositions(xMinModule, xMinModule + panelProps.Width +
																	plantProps.DistanceX, mountingData.MaxExtensionHori, out moduleDepthForAlignment);
						// GetRafterPositions reports a spacing of 0 when no rafter with a
						// predecessor is selected. Such fields are skipped: they keep no axes and
						// stay non-virtual.
						if(moduleDepthForAlignment < UtilDefines.EPSILON) {
							continue;
						}
						// Finds the smallest number of rafter spacings n for which n*spacing/width
						// reaches the ratio, then steps back one if the smaller n is closer.
						// Example: width 1.0, spacing 0.6, ratio 0.7. n=1 gives 0.6 and n=2 gives
						// 1.2; since |0.7-0.6|=0.1 is less than 1.2-0.7=0.5, n returns to 1. If
						// the ratio is under half of spacing/width, the step back leaves n at 0.
						int   numberUnitsOnPanel = 1;
						double countRailHoriSub = moduleDepthForAlignment / panelProps.Width;
						while(countRailHoriSub < railDistanceRatio) {
							++numberUnitsOnPanel;
							countRailHoriSub = numberUnitsOnPanel * moduleDepthForAlignment / panelProps.Width;
						}
						if(Math.Abs(railDistanceRatio - (countRailHoriSub - (moduleDepthForAlignment / panelProps.Width))) <
															(countRailHoriSub - railDistanceRatio)) {
							countRailHoriSub -= moduleDepthForAlignment / panelProps.Width;
							-- numberUnitsOnPanel;
						}
						// Writes the horizontal module gap back into plantProps. Example: width
						// 1.0, spacing 0.6 and n=1 give DistanceX = 0.2. Later fields and later
						// calls read this changed gap.
						plantProps.DistanceX    = (panelProps.Width - moduleDepthForAlignment * numberUnitsOnPanel) / 2;

						// Distance from the module's left edge in to the left rafter. Example:
						// width 1.0 and MaxAnchorDistanceHori 0.6 give 0.2.
						double zTemp = (panelProps.Width - mountingData.MaxAnchorDistanceHori) / 2;

						//find [0] (next left) or [0/1] if first is the same (last left)/ [size-1-numberUnitsOnPanel] (last left)
							//or [size-1-numberUnitsOnPanel-1] (next left from the end)
						// current rafter positions:
						bool thereIsLeftField = (i > 0 && plantProps.GridFieldHasModule(i - 1, j));
						// Neighbour flags decide how far the axes extend and which edge checks run
						// further down.
						bool thereIsRightField = (plantProps.CountX > i + 1 && plantProps.GridFieldHasModule(i + 1, j));
						bool thereIsLowerField = (plantProps.CountY > 0 && plantProps.GridFieldHasModule(i, j - 1));
						bool thereIsUpperField = (plantProps.CountY > j + 1 && plantProps.GridFieldHasModule(i, j + 1));
						double yMaxModule = plantProps.GetGridFieldCenter(panelProps, i, j).y + panelProps.Height / 2;

						// At least n+1 rafters are needed, so that the right axis, n places after
						// the left one, exists.
						if(rafterPositions.Count > numberUnitsOnPanel) {
							int index = 0;
							double xMinAxis = rafterPositions[index];
							// If the first rafter lies left of the module and there are enough
							// rafters to spare, the next rafter becomes the left axis. This covers
							// doubled rafters standing together at an edge.
							if(rafterPositions.Count > 2 && rafterPositions.Count > numberUnitsOnPanel + 1 && rafterPositions[index] < xMinModule) {
								xMinAxis = rafterPositions[++index]; //next system (in case we have double rafters standing/ together at the end)
							}
							// The module is re-placed so that its left edge lies zTemp left of the
							// chosen rafter.
							xMinModule = xMinAxis - zTemp;

							var xMaxModule      = (xMinModule + panelProps.Width);
							// With top-aligned profiles the left axis follows the module edge;
							// otherwise it lies on the rafter.
							var xMinAxisForAnchor = (mountingData.IsProfileTopAligned) ? xMinModule : xMinModule + zTemp;
							// The right axis is the rafter numberUnitsOnPanel places after the
							// left one. The Count checks above keep this index in range.
							var xMaxAxisForAnchor = rafterPositions[index + numberUnitsOnPanel];

							// In the lowest occupied row the axis starts MinExtensionVert below
							// the module. At the top it reaches over the gap to the next module,
							// or MinExtensionVert past the module if there is none.
							if(!thereIsLowerField) {
								yMinModule = yMinModule - mountingData.MinExtensionVert;
							}
							currentField.Axes.Add(new Line3 (xMinAxisForAnchor, yMinModule,
								zAnchors, xMinAxisForAnchor, yMaxModule + (thereIsUpperField ? plantProps.DistanceY : mountingData.MinExtensionVert), zAnchors));

							// With top-aligned profiles, a field that has a right neighbour gets
							// only its left axis.
							if(!mountingData.IsProfileTopAligned || (mountingData.IsProfileTopAligned && !thereIsRightField)) {
								currentField.Axes.Add(new Line3(xMaxAxisForAnchor, yMinModule,
								zAnchors, xMaxAxisForAnchor, yMaxModule + (thereIsUpperField ? plantProps.DistanceY : mountingData.MinExtensionVert), zAnchors));
							}

							// Runs only for fields without a left neighbour whose first axis
							// starts left of the module. Such a field turns virtual if its first
							// axis hits an opening or any of its axes is not on a rafter. The
							// right-edge check is nested here, so it runs only for fields with no
							// neighbour on either side.
							if(thereIsLeftField == false && currentField.Axes.Count > 0 && currentField.Axes[0].p1.x < xMinModule) {
								if(FindInvalidAxis(currentField.Axes[0], i, j, true) || !CheckVerticalRafterAndAxis(currentField.Axes, i, j, rafterPositions)) {
									currentField.IsVirtual = true;
								} else
								if(thereIsRightField == false && currentField.Axes.Count > 0 && currentField.LastAxis.p1.x > xMaxModule) {
									// Runs with checkOnly set, so a hole hit here records no
									// invalid field.
									FindInvalidAxis(currentField.LastAxis, i, j, true);
								}
							}
						}
					}
				}
			}

			// Virtual fields are left out of the merge. Anchors are placed with the centre-out
			// layout allowed.
			AddAnchorsVerticalAndAxes(MergeAxes (allPlantFields, true), zProfiles, anchorDistance, true);
		}

		/// <summary>
		/// Lays horizontal profiles across the module rows and snaps their ends to rafters. steps
		/// is how many rafter spacings lie between anchors; -1 means derive it from
		/// MaxAnchorDistanceHori. Fields whose edge overhang cannot be met are recorded as invalid
		/// and made virtual.
		/// </summary>
		protected void StandardHorizontalMounted(double railDistanceRatio, double anchorDistance, int steps = -1) {
			if(mountingArea == null || areaBounds == null || rafterAxes.Count == 0) {
				return;
			}

			double zProfiles     = -0.5 * panelProps.Depth - parentDepthOffset;
			double zAnchors      =   zProfiles + mountingData.AnchorHeight;

			var allPlantFields  = new List<List<PlantGridField>>(plantProps.CountY);
			// Tracks the occupied index range. With no module anywhere, the minimums stay at the
			// counts and the maximums at 0.
			int plantCountXMin = plantProps.CountX, plantCountXMax = 0, plantCountYMin = plantProps.CountY, plantCountYMax = 0;
			for(int x = 0; x < plantProps.CountX; ++ x) {
				var tmpFields = new List<PlantGridField>(plantProps.CountX);
				for(int y = 0; y < plantProps.CountY; ++ y) {
					if(plantProps.GridFieldHasModule(x, y)) {
						if(plantCountXMin > x) plantCountXMin = x;
						if(plantCountYMin > y) plantCountYMin = y;
						if(plantCountXMax < x) plantCountXMax = x;
						if(plantCountYMax < y) plantCountYMax = y;
					}
					tmpFields.Add(new PlantGridField(x, y));
				}
				allPlantFields.Add(tmpFields);
			}

			//compute horizontal positions for each profile depending on given rail distance ratio
			var countRailHori = (panelProps.Height * railDistanceRatio) / 2;
			// The left end uses the lowest occupied row and the right end uses row 0. Both use the
			// panel width around the grid-field centre.
			var xMinModuleOverAll = plantProps.GetGridFieldCenter(panelProps,
				plantCountXMin, plantCountYMin).x - panelProps.Width / 2;
			var xMaxModuleOverAll = plantProps.GetGridFieldCenter(panelProps,
				plantCountXMax, 0).x + panelProps.Width / 2;

			double moduleDepthForAlignment;
			// This first pass only measures the rafter spacing with the current overhang limit.
			var rafterPositions = GetRafterPositions(xMinModuleOverAll, xMaxModuleOverAll, mountingData.MaxExtensionHori, out moduleDepthForAlignment);
			if(steps == -1) {
				// Example: MaxAnchorDistanceHori 1.0 and spacing 0.4 give steps 2; a spacing of
				// 0.6 gives 1. The parent's overhang for that span then replaces MaxExtensionHori,
				// and the rafters are selected again with it.
				steps = (int)System.Math.Floor(mountingData.MaxAnchorDistanceHori / moduleDepthForAlignment);
				if(steps < 1) steps = 1;
				mountingData.MaxExtensionHori = mExtendedParent.CalculateOverhang(moduleDepthForAlignment * steps, false);
				rafterPositions = GetRafterPositions(xMinModuleOverAll, xMaxModuleOverAll, mountingData.MaxExtensionHori, out moduleDepthForAlignment);
			}

			// The x extent of a column comes from its lowest occupied row and is reused for every
			// row of that column.
			for(int x = plantCountXMin; x < plantProps.CountX; ++ x) {
				double xMinModule = plantProps.GetGridFieldCenter(panelProps, x, plantCountYMin).x - panelProps.Width / 2;
				double xMaxModule = plantProps.GetGridFieldCenter(panelProps, x, plantCountYMin).x + panelProps.Width / 2;

				for(int y = plantCountYMin; y < plantProps.CountY; ++ y) {
					var currentField = allPlantFields[x][y];
					if(plantProps.GridFieldHasModule(x, y)) {
						bool thereIsLeftField   = (x > 0 && plantProps.GridFieldHasModule(x - 1, y));
						bool thereIsRightField  = (plantProps.CountX > x + 1 && plantProps.GridFieldHasModule(x + 1, y));
						bool thereIsUpperField  = (plantProps.CountY > y + 1 && plantProps.GridFieldHasModule(x, y + 1));

						//find [0] (next left) or [0/1] if first is the same (last left)/ [size-1-n] (last left)
							//or [size-1-n-1] (next left from the end)
						double yMinModule = plantProps.GetGridFieldCenter(panelProps, x, y).y -
													(panelProps.Height + plantProps.DistanceY) / 2;
						// Keeps the rafters from the last one at or left of the module through the
						// first one past its right edge.
						var currentRaftersOnField = GetCurrentRafters(xMinModule, xMaxModule, rafterPositions);
						// current rafter positions:
						double horiYMin = mountingData.IsProfileTopAligned ? yMinModule : yMinModule + countRailHori;
						double horiYMax = mountingData.IsProfileTopAligned ? yMinModule + panelProps.Height :
											yMinModule + panelProps.Height - countRailHori;

						var horiXMin = 0.0;
						var horiXMax = 0.0;

						// A field with no rafter under it is invalid, but it still gets its axes
						// below, with horiXMin and horiXMax at 0.
						if(currentRaftersOnField.Count < 1) {
							AddInvalidField (new [] {x, y});
							currentField.IsVirtual = true;
						}
						// At the left edge of a row there are three cases. If the first rafter
						// lies inside the module, the field is invalid once that gap exceeds
						// MaxExtensionHori, and the profile starts MinExtensionHori before the
						// module. If the second rafter is too far from the edge, the profile
						// starts MinExtensionHori before the first rafter. Otherwise it starts
						// MinExtensionHori before the module.
						if(thereIsLeftField == false && currentRaftersOnField.Count > 0) {
							//not the first rafter calculated, but not valid:
							if(currentRaftersOnField[0] > xMinModule + UtilDefines.EPSILON) {
								//very first rafter calculated is not in field: too long overhang
								if((currentRaftersOnField[0] - xMinModule) > mountingData.MaxExtensionHori) {
									AddInvalidField (new [] {x, y});
									currentField.IsVirtual = true;
								}
								horiXMin = xMinModule - mountingData.MinExtensionHori;
							} else
							if(currentRaftersOnField.Count > 1 && currentRaftersOnField[1] - xMinModule > mountingData.MaxExtensionHori  + UtilDefines.EPSILON) {
								horiXMin = currentRaftersOnField[0] - mountingData.MinExtensionHori;
							} else {
								horiXMin = xMinModule - mountingData.MinExtensionHori;
							}
						}

						// At the right edge, if there are fewer than two rafters or the
						// second-to-last rafter is too far from the module edge, the profile ends
						// MinExtensionHori after the last rafter. If the module still overhangs
						// that end by more than MaxExtensionHori, the field is invalid; otherwise
						// the profile ends MinExtensionHori past the module.
						if(thereIsRightField == false && currentRaftersOnField.Count > 0) {
							if(currentRaftersOnField.Count < 2 || xMaxModule - currentRaftersOnField[currentRaftersOnField.Count - 2] > mountingData.MaxExtensionHori + UtilDefines.EPSILON) {
								horiXMax = currentRaftersOnField[currentRaftersOnField.Count - 1] + mountingData.MinExtensionHori;
								if(xMaxModule > horiXMax) {
									if(xMaxModule - horiXMax > mountingData.MaxExtensionHori + UtilDefines.EPSILON) {
										AddInvalidField(new[] { x, y });
										currentField.IsVirtual = true;
									} else {
										horiXMax = xMaxModule + mountingData.MinExtensionHori;
									}
								}
							} else {
								horiXMax = xMaxModule + mountingData.MinExtensionHori;
							}
						}

						// Inner fields span their module plus the gap to the right, so the axes of
						// neighbouring fields meet end to end and MergeAxes can join them.
						double x1Profile = (!thereIsLeftField ? horiXMin : xMinModule);
						double x2Profile = (!thereIsRightField ? horiXMax : xMaxModule + plantProps.DistanceX);

						//lines with exact mounting area count, positions only:
						currentField.Axes.Add(new Line3(x1Profile, horiYMin, zAnchors, x2Profile, horiYMin, zAnchors));

						// upper profile:
						if(!mountingData.IsProfileTopAligned || (mountingData.IsProfileTopAligned && !thereIsUpperField)) {
							currentField.Axes.Add(new Line3(x1Profile, horiYMax + plantProps.DistanceY, zAnchors, x2Profile,
									horiYMax + plantProps.DistanceY, zAnchors));
						}
						// && binds tighter than ||, so this runs for every field without a right
						// neighbour, virtual or not. Any invalid axis marks the field virtual, and
						// the flag stays set.
						if(!currentField.IsVirtual && !thereIsLeftField || !thereIsRightField) {
							foreach(var line in currentField.Axes) {
								currentField.IsVirtual |= FindInvalidAxis(line, x, y, false);
							}
						}
					}
				}
			}

			// Merges the non-virtual fields' axes into rows and passes them on with steps and the
			// possibly updated MaxExtensionHori.
			AddAnchorsHorizontalAndAxes(MergeAxes(allPlantFields, false), zProfiles, steps, mountingData.MaxExtensionHori);
		}

		/// <summary>
		/// Walks the sorted, distinct rafter x positions along each merged horizontal axis and adds
		/// an anchor where a rafter is needed. It moves the axis ends in place to fit the first and
		/// last anchors, and stores a copy of each axis as an upper or lower profile. The anchor x
		/// positions go to SetOverhangInfo.
		/// </summary>
		protected void AddAnchorsHorizontalAndAxes(Line3List allAxis, double zAnchor, int steps, double maxAllowedExtend,
													bool onlyLowerProfiles = false) {
			var distinctRafterPositionsX = new List<double>();
			foreach(var rafter in rafterAxes) {
				// Positions are rounded with the Util Round and de-duplicated, so doubled rafters
				// count once.
				double xSlope = Math.Round(rafter.p1.x);
				if(!distinctRafterPositionsX.Contains(xSlope)) {
					distinctRafterPositionsX.Add(xSlope);
				}
			}
			distinctRafterPositionsX.Sort();

			for(int lineIndex = 0; lineIndex < allAxis.Count; ++ lineIndex) {
				var line = allAxis[lineIndex];
				var xPositions = new List<double>();
				// Starting at MinValue makes the spacing test pass for the first rafter inside the
				// axis, so that rafter always gets an anchor.
				double lastRafterPosition = double.MinValue;
				for(int rafterIndex = 0; rafterIndex < distinctRafterPositionsX.Count; ++ rafterIndex) {
					double rafterPosition = distinctRafterPositionsX[rafterIndex];
					// A rafter at or before the axis start gets an anchor only if the next rafter
					// lies beyond start plus maxAllowedExtend. The axis start then moves to
					// MinExtensionHori before this rafter.
					if(rafterPosition <= line.p1.x) {   //axis starts after first rafter position
						if(distinctRafterPositionsX.Count > rafterIndex + 1 &&
							distinctRafterPositionsX[rafterIndex + 1] > line.p1.x + maxAllowedExtend) {//first anchor too far from profile
							var newAnchorPosition = new Vector3(rafterPosition, line.p1.y, zAnchor);
							mountingResult.AnchorPositions.Add(newAnchorPosition); //new anchor position found
							line.p1.x = rafterPosition - mountingData.MinExtensionHori; //change start of profile axes to fit first anchor
							xPositions.Add(rafterPosition);
							lastRafterPosition = rafterPosition;
						}
					} else if(rafterPosition >= line.p1.x && rafterPosition <= line.p2.x) {
						if(steps == 1 || (rafterIndex < distinctRafterPositionsX.Count - 1 &&
							distinctRafterPositionsX[rafterIndex + 1] - lastRafterPosition - UtilDefines.EPSILON > mountingData.MaxAnchorDistanceHori)) {
							//axis start before rafterIndex, axis end after rafter index:
							var newAnchorPosition = new Vector3(rafterPosition, line.p1.y, zAnchor);
							mountingResult.AnchorPositions.Add(newAnchorPosition); //new anchor position found
							xPositions.Add(rafterPosition);
							lastRafterPosition = rafterPosition;
						}
					} else if(rafterIndex > 0 && distinctRafterPositionsX[rafterIndex - 1] < line.p2.x - maxAllowedExtend) {
						//axis start before rafter index, axis end before rafter index - max allowed extend:
						//last possibility
						var lastAnchorPosition = new Vector3(rafterPosition, line.p1.y, zAnchor);
						mountingResult.AnchorPositions.Add(lastAnchorPosition); //new anchor position found
						xPositions.Add(rafterPosition);
						line.p2.x = rafterPosition + mountingData.MinExtensionHori; //change end of profile axes to fit last anchor
					} else if(steps != 1) {	//case 2 anchors only: first && last handled at first to rafter collision
						// This anchor sits on the previous rafter, and its x is recorded in
						// xPositions. It is kept for display only.
						if(xPositions.Count == 0 || (rafterIndex > 0 && xPositions.Count < 2)
								|| (line.p2.x - xPositions[xPositions.Count - 1]) > maxAllowedExtend)
						{
							// Add invalid anchor that is not used, but displayed for info:
							var lastAnchorPosition = new Vector3(distinctRafterPositionsX[rafterIndex - 1], line.p1.y, zAnchor);
							mountingResult.AnchorPositions.Add(lastAnchorPosition); //new anchor position found
							xPositions.Add(distinctRafterPositionsX[rafterIndex - 1]);
						}
					}
				}

				// A copy is stored because the loop above changed this axis's end points.
				if(onlyLowerProfiles) {
					mountingResult.ProfileAxesHLower.Add(new Line3(line));
				} else {
					mountingResult.ProfileAxesH.Add(new Line3(line));
				}
				// The quarter-width offset applies only to bottom horizontal, top-aligned profiles
				// when vertical profile axes are already in the result.
				double offset = 0;
				if(mountingData.IsProfileHorizontalBottom && mountingResult.ProfileAxesV.Count != 0 && mountingData.IsProfileTopAligned) {
					offset = panelProps.Width / 4;
				}
				// The ends passed on are widened by MinExtensionHori once more, beyond the already
				// adjusted axis ends.
				SetOverhangInfo(true, xPositions, line.p1.x - mountingData.MinExtensionHori, line.p2.x + mountingData.MinExtensionHori, offset);
			}
		}

		/// <summary>
		/// For each vertical axis, places anchors either outward from the centre in steps of
		/// anchorDistance, or spread evenly between the two ends. The even spread is used when
		/// allowFromCenter is false or when the centre layout needs too many anchors. A copy of
		/// each axis is added to ProfileAxesV.
		/// </summary>
		protected void AddAnchorsVerticalAndAxes(Line3List axisV, double zAnchor, double anchorDistance, bool allowFromCenter = true) {
			// maxDistance keeps the value passed in, because anchorDistance is overwritten by the
			// even spread. Axes later in the loop then see the overwritten anchorDistance.
			var maxDistance = anchorDistance;
			foreach(var axis in axisV) {
				var anchorPositions     = new List<double>();
				// Example: axis from y 0 to 2.0, distance 0.8, MaxExtensionVert 0.2. The centre
				// anchor is at 1.0, then 0.2 below and 1.8 above. Both ends are within 0.2, so no
				// end anchors are added, giving 0.2, 1.0 and 1.8.
				if(axis.Length > anchorDistance) {
					var posFromCenter = axis.p1.y + axis.Length / 2;
					anchorPositions.Add(posFromCenter);
					for(double tmpPos = posFromCenter - anchorDistance; tmpPos >= axis.p1.y; tmpPos -= anchorDistance) {
						anchorPositions.Add(tmpPos);
					}
					if(System.Math.Abs(anchorPositions[anchorPositions.Count - 1] - axis.p1.y) > mountingData.MaxExtensionVert) {
						anchorPositions.Add(axis.p1.y);
					}
					posFromCenter += anchorDistance;
					for(double tmpPos = posFromCenter; tmpPos <= axis.p2.y; tmpPos += anchorDistance) {
						anchorPositions.Add(tmpPos);
					}

					if(System.Math.Abs(axis.p2.y - anchorPositions[anchorPositions.Count - 1]) > mountingData.MaxExtensionVert) {
						anchorPositions.Add(axis.p2.y);
					}
				} else {
					// An axis no longer than the spacing gets one anchor at each end.
					anchorPositions.Add(axis.p1.y);
					anchorPositions.Add(axis.p2.y);
				}

				anchorPositions.Sort();

				// Number of middle anchors when the ends are inset by the minimum or the maximum
				// extension. Example: length 2.0, MinExtensionVert 0.1, MaxExtensionVert 0.2,
				// distance 0.8 give ceil(1.8/0.8)-1 = 2 and ceil(1.6/0.8)-1 = 1.
				var anchorCountFromCenter = (int)System.Math.Ceiling((axis.Length - 2 * mountingData.MinExtensionVert) / maxDistance) - 1;
				var anchorCountFromStart = (int)System.Math.Ceiling((axis.Length - 2 * mountingData.MaxExtensionVert) / maxDistance) - 1;
				// In the example the centre layout has 3 anchors, which is not more than 1+2, so
				// it is kept.
				if(!allowFromCenter || anchorPositions.Count > anchorCountFromStart + 2) {
					anchorPositions.Clear();

					// The end anchors are inset by MaxExtensionVert when that needs fewer middle
					// anchors; otherwise they are inset by MinExtensionVert.
					var tempExtensionVertMaximum = anchorCountFromStart < anchorCountFromCenter ? mountingData.MaxExtensionVert : mountingData.MinExtensionVert;
					mountingResult.AnchorPositions.Add(new Vector3(axis.p1.x, axis.p1.y + tempExtensionVertMaximum, zAnchor));
					//first anchor:
					anchorPositions.Add(mountingResult.AnchorPositions[mountingResult.AnchorPositions.Count - 1].y);

					// Example: length 2.0, inset 0.2 and one middle anchor give a spacing of 1.6/2
					// = 0.8, with anchors at 0.2, 1.0 and 1.8.
					anchorDistance = ((axis.Length - 2 * tempExtensionVertMaximum) / (anchorCountFromStart + 1));
					if(anchorCountFromStart > 0) {
						//middle anchors:
						for(int v = 0; v < anchorCountFromStart; ++ v) {
							mountingResult.AnchorPositions.Add(new Vector3(axis.p1.x,
											axis.p1.y + tempExtensionVertMaximum + anchorDistance * (v + 1), zAnchor));
							anchorPositions.Add(mountingResult.AnchorPositions[mountingResult.AnchorPositions.Count - 1].y);
						}
					}
					//last anchor:
					mountingResult.AnchorPositions.Add(new Vector3(axis.p1.x,
						axis.p2.y - tempExtensionVertMaximum,
						zAnchor));
					anchorPositions.Add(mountingResult.AnchorPositions[mountingResult.AnchorPositions.Count - 1].y);
				} else {
					for(int v = 0; v < anchorPositions.Count; ++ v) {
						mountingResult.AnchorPositions.Add(new Vector3(axis.p1.x, anchorPositions[v],zAnchor));
					}
				}

				mountingResult.ProfileAxesV.Add(new Line3(axis));
				SetOverhangInfo(true, anchorPositions, axis.p1.y, axis.p2.y, 0);
			}
		}

		/// <summary>
		/// Hook for derived classes. Here it does nothing, and both callers pass lowerLayer as
		/// true.
		/// </summary>
		protected virtual void SetOverhangInfo(bool lowerLayer, List<double> anchorPositions, double firstPos, double lastPos, double offset) {		}
		/// <summary>
		/// Builds the horizontal profiles that lie on top of the vertical axes of one field, raised
		/// by ProfileHeightV. Virtual fields get an empty list. Edge fields extend past the
		/// outermost axis by MinExtensionHori plus half the vertical profile width.
		/// </summary>
		protected Line3List AddHorizontalModuleProfiles(PlantGridField currentField, int indexX, int indexY,
				double zProfile, double yMin, double yMax) {
			var resultingProfileAxes = new Line3List();
			if(currentField.IsVirtual) {
				return resultingProfileAxes;
			}

			bool thereIsUpperField  = (plantProps.CountY > indexY + 1 && plantProps.GridFieldHasModule(indexX, indexY + 1));
			bool thereIsLeftField   = (indexX > 0 && plantProps.GridFieldHasModule(indexX - 1, indexY));
			bool thereIsRightField = (plantProps.CountX > indexX + 1 && plantProps.GridFieldHasModule(indexX + 1, indexY));

			// Without top alignment, profiles go at a quarter and three quarters of the height.
			// Example: height 1.6 puts them at yMin+0.4 and yMin+1.2.
			double middleHeightBetweenPanels = panelProps.Height / 2;

			double zAttach = zProfile + mountingData.ProfileHeightV;
			double xMin = plantProps.GetGridFieldCenter(panelProps, indexX, indexY).x - panelProps.Width / 2;
			// At a left edge, if the first axis lies left of the module, the profile starts past
			// that axis; otherwise it starts MinExtensionHori before the module.
			if(!thereIsLeftField && currentField.Axes.Count > 0) {
				double smallestX = currentField.Axes[0].p1.x;
				if(smallestX < xMin) {
					xMin = smallestX - mountingData.MinExtensionHori - mountingData.ProfileWidthV / 2;
				} else {
					xMin = xMin - mountingData.MinExtensionHori;
				}
			}

			// Inner fields reach across the gap to the next module. At a right edge the gap is
			// removed and the last axis decides the end, as on the left.
			double xMax = plantProps.GetGridFieldCenter(panelProps, indexX, indexY).x + panelProps.Width / 2 + plantProps.DistanceX;
			if(!thereIsRightField && currentField.Axes.Count > 0) {
				xMax = xMax - plantProps.DistanceX;
				double maxX = currentField.LastAxis.p1.x;
				xMax = (maxX > xMax) ? maxX + mountingData.MinExtensionHori + mountingData.ProfileWidthV / 2 :
						xMax + mountingData.MinExtensionHori;
			}

			// With top alignment the lower profile lies at yMin. The upper one, one height plus
			// gap higher, is added only when no module lies above.
			if(mountingData.IsProfileTopAligned) {
				var leftVertexBottom = new Vector3(xMin, yMin, zAttach);
				var rightVertexBottom = new Vector3(xMax, yMin, zAttach);
				resultingProfileAxes.Add(new Line3(leftVertexBottom, rightVertexBottom));
				if(!thereIsUpperField) {
					leftVertexBottom = new Vector3(xMin, yMin + panelProps.Height + plantProps.DistanceY, zAttach);
					rightVertexBottom = new Vector3(xMax, yMin + panelProps.Height + plantProps.DistanceY, zAttach);
					resultingProfileAxes.Add(new Line3(leftVertexBottom, rightVertexBottom));
				}
			}
			else {
				var yMid = yMin + middleHeightBetweenPanels / 2;
				var yTop = yMin + middleHeightBetweenPanels / 2 + middleHeightBetweenPanels;

				var leftVertexBottom = new Vector3(xMin, yMid, zAttach);
				var rightVertexBottom = new Vector3(xMax, yMid, zAttach);
				resultingProfileAxes.Add(new Line3(leftVertexBottom, rightVertexBottom));

				leftVertexBottom = new Vector3(xMin, yTop, zAttach);
				rightVertexBottom = new Vector3(xMax, yTop, zAttach);
				resultingProfileAxes.Add(new Line3(leftVertexBottom, rightVertexBottom));
			}
			return resultingProfileAxes;
		}

		/// <summary>
		/// Builds the vertical profiles that lie on top of the horizontal axes of one field, raised
		/// by ProfileHeightH. Virtual fields get an empty list. When there is no module below or
		/// above, the code reads Axes[0] or LastAxis, so such a field needs at least one axis.
		/// </summary>
		protected Line3List AddVerticalModuleProfiles(PlantGridField currentField, int indexX, int indexY,
				double zProfile, double yMin, double yMax) {
			if(currentField.IsVirtual) {
				return new Line3List();
			}

			int i = indexX;
			int j = indexY;

			var hProfilesVer = new Line3List();

			bool thereIsUpperField  = (plantProps.CountY > j + 1 && plantProps.GridFieldHasModule(i, j + 1));
			bool thereIsLowerField  = (j > 0 && plantProps.GridFieldHasModule(i, j - 1));
			bool thereIsRightField = (plantProps.CountX > i + 1 && plantProps.GridFieldHasModule(i + 1, j));

			// Without top alignment, profiles go at a quarter and three quarters of the width.
			// Example: width 1.0 puts them 0.25 and 0.75 right of the module's left edge.
			double x = plantProps.GetGridFieldCenter(panelProps, i, j).x - panelProps.Width / 2;
			var width = panelProps.Width / 2;
			x += width / 2;

			//calculate height positions:
			double HprofileAttach = zProfile + mountingData.ProfileHeightH;

			// At the bottom of a column the profile starts MinExtensionVert below the lower of the
			// first axis and yMin. If that lower value is the axis, it also extends half the
			// horizontal profile width further.
			var yMinAxis = yMin;
			if(!thereIsLowerField) {
				var minY = Math.Min(currentField.Axes[0].p1.y, yMin);
				yMinAxis = minY - mountingData.MinExtensionVert;
				if(yMin > minY) {
					yMinAxis -= mountingData.ProfileWidthH / 2;
				}
			}
			// At the top, the vertical gap is removed from yMax before it is compared with the
			// last axis. The extension then mirrors the bottom case.
			var yMaxAxis = yMax;
			if(!thereIsUpperField) {
				var maxY = Math.Max(currentField.LastAxis.p1.y, yMax - plantProps.DistanceY);
				yMaxAxis = maxY + mountingData.MinExtensionVert;
				if(yMax < maxY) {
					yMaxAxis += mountingData.ProfileWidthH / 2;
				}
			}

			if(!mountingData.IsProfileTopAligned) {
				var tempPosition = new Vector3(x, yMinAxis, HprofileAttach);
				var tempPosition2 = new Vector3(x, yMaxAxis, HprofileAttach);
				hProfilesVer.Add(new Line3(tempPosition, tempPosition2));

				tempPosition = new Vector3(x + width, yMinAxis, HprofileAttach);
				tempPosition2 = new Vector3(x + width, yMaxAxis, HprofileAttach);
				hProfilesVer.Add(new Line3(tempPosition, tempPosition2));
			}
			else {
				// With top alignment the profiles lie on the module's left edge. Only the
				// rightmost module also gets one across the gap, past its right edge.
				x = plantProps.GetGridFieldCenter(panelProps, i, j).x - panelProps.Width / 2;
				var tempPosition = new Vector3(x, yMinAxis, HprofileAttach);
				var tempPosition2 = new Vector3(x, yMaxAxis, HprofileAttach);
				hProfilesVer.Add(new Line3(tempPosition, tempPosition2));

				if(!thereIsRightField) {
					x += panelProps.Width + plantProps.DistanceX;
					tempPosition = new Vector3(x, yMinAxis, HprofileAttach);
					tempPosition2 = new Vector3(x, yMaxAxis, HprofileAttach);
					hProfilesVer.Add(new Line3(tempPosition, tempPosition2));
				}
			}
			return hProfilesVer;
		}

		/// <summary>
		/// Picks the rafters that matter for the span from firstPosX to lastPosX and returns their
		/// rounded, distinct x positions, sorted. rafterDistance receives the largest gap between a
		/// selected rafter and the rafter before it in rafterAxes, whether or not that one was
		/// selected. It is 0 when no selected rafter has a predecessor.
		/// </summary>
		protected List<double> GetRafterPositions(double firstPosX, double lastPosX, double maxExtension,
												out double rafterDistance) {
			rafterDistance = 0.0;
			var distinctRafterPositionsX = new List<double>();
			for(int i = 0; i < rafterAxes.Count; ++ i) {
				// Keeps rafter i only if it is the last one or the next rafter is not left of the
				// start. Example: start 1.0 and rafters 0, 0.6, 1.2 drop 0 and keep 0.6.
				if(i >= rafterAxes.Count - 1 || !(rafterAxes[i + 1].p1.x < firstPosX)) {		//skip rafters before start of plant
					// Also drops rafter i when the next rafter lies right of the start and within
					// maxExtension of it. Continuing the example with maxExtension 0.3, rafter 0.6
					// is dropped because 1.2 is within reach, so 1.2 is kept.
					if(i >= rafterAxes.Count - 1 || !(rafterAxes[i + 1].p1.x > firstPosX) || !(firstPosX + maxExtension >= rafterAxes[i + 1].p1.x)) {  //skip not required rafters
						// Stops once this rafter and the previous one both lie past the end, so at
						// most one rafter beyond the end is kept.
						if(i > 0 && rafterAxes[i].p1.x > lastPosX && rafterAxes[i - 1].p1.x >= lastPosX) { //skip rafters at end of plant
							break;
						}
						double xSlope = Math.Round(rafterAxes[i].p1.x);
						if(!distinctRafterPositionsX.Contains(xSlope)) {
							distinctRafterPositionsX.Add(xSlope);
						}

						if(i > 0) {
							double deltaRafter = rafterAxes[i].p1.x - rafterAxes[i - 1].p1.x;
							if(deltaRafter > rafterDistance) {
								rafterDistance = deltaRafter;
							}
						}
					}
				}
			}
			distinctRafterPositionsX.Sort();
			return distinctRafterPositionsX;
		}
		/// <summary>
		/// Returns the slice of a sorted position list that covers a field: from the last entry at
		/// or left of xMinField through the first entry past xMaxField. Example: 0, 0.6, 1.2, 1.8
		/// with a field from 0.7 to 1.3 gives 0.6, 1.2, 1.8.
		/// </summary>
		protected List<double> GetCurrentRafters(double xMinField, double xMaxField, List<double> anchorPositions) {
			var rafters = new List<double>();
			for(int i = 0; i < anchorPositions.Count; ++ i) {
				double anchorX = anchorPositions[i];
				if(i >= anchorPositions.Count - 1 || !(anchorPositions[i + 1] < xMinField)) {		//skip rafters before start of plant
					if(i > 0 && anchorPositions[i - 1] > xMaxField) { //skip rafters at end of the field
						break;
					}
					rafters.Add(anchorX);
				}
			}
			return rafters;
		}
		/// <summary>
		/// Same selection as GetCurrentRafters, applied to lines by their p1.y against a y range.
		/// </summary>
		protected Line3List GetFieldPurlinAxes(double yMinField, double yMaxField, Line3List anchorPositions) {
			var purlins = new Line3List();
			for(int i = 0; i < anchorPositions.Count; ++ i) {
				if(i >= anchorPositions.Count - 1 || !(anchorPositions[i + 1].p1.y < yMinField)) {		//skip rafters before start of plant
					if(i > 0 && anchorPositions[i - 1].p1.y > yMaxField) { //skip rafters at end of the field
						break;
					}
					purlins.Add(anchorPositions[i]);
				}
			}
			return purlins;
		}

		/// <summary>
		/// Selects rafter lines by p1.y against the y extent of grid column 0, using the same edge
		/// rules as GetCurrentRafters.
		/// </summary>
		protected Line3List GetCurrentPurlinAxes() {			
			double yMinPlant = plantProps.GetGridFieldCenter(panelProps, 0, 0).y - panelProps.Height / 2;
			double yMaxPlant = plantProps.GetGridFieldCenter(panelProps, 0, plantProps.CountY - 1).y + panelProps.Height / 2;
			var rafters = new Line3List();
			for(int i = 0; i < rafterAxes.Count; ++ i) {
				if(i >= rafterAxes.Count - 1 || !(rafterAxes[i + 1].p1.y < yMinPlant)) {		//skip rafters before start of plant
					if(i > 0 && rafterAxes[i - 1].p1.y > yMaxPlant) { //skip rafters at end of the field
						break;
					}
					rafters.Add(rafterAxes[i]);
				}
			}
			return rafters;
		}

		/// <summary>
		/// For each module cell, computed from the centred plant size plus Offset, it looks for
		/// horizontal profiles that span the module's full width at a y inside the module. A module
		/// with a left neighbour gets a mid clamp in the middle of the gap, otherwise an end clamp
		/// at its left edge. A module with no right neighbour also gets an end clamp at its right
		/// edge.
		/// </summary>
		protected void ComputeModuleClampsHori(double z, Line3List profileAxesH) {
			var overallPlantWidth = plantProps.GetPlantWidth(panelProps, false);
			var overallPlantHeight = plantProps.GetPlantHeight(panelProps, false);
			var width = panelProps.Width;
			var height = panelProps.Height;

			for(int i = 0; i < plantProps.CountX; ++ i) {
				// Example: plant width 3.1, module width 1.0, gap 0.05, i=1 and no offset give
				// xMin = -1.55+1.0+0.05 = -0.5 and xMax = 0.5.
				double xMinModule = -0.5 * overallPlantWidth +                  //left:
							(width * i) + (plantProps.DistanceX * i) +     //module position
												plantProps.Offset.x;
				double xMaxModule = -0.5 * overallPlantWidth +                  //left:
							(width * (i + 1)) + (plantProps.DistanceX * i) +     //module position
												plantProps.Offset.x;
				for(int j = 0; j < plantProps.CountY; ++ j) {
					double yMinModule = -0.5 * overallPlantHeight +         //lower:
						(height * j) + (plantProps.DistanceY * j) +     // module position
												plantProps.Offset.y;
					double yMaxModule = -0.5 * overallPlantHeight +         //lower:
						(height * (j + 1)) + (plantProps.DistanceY * j) +     // module position
												plantProps.Offset.y;
					foreach(var profile in profileAxesH) {
						//inside y position:
						if(profile.p1.y < yMinModule || profile.p1.y > yMaxModule ||
							profile.p1.x > xMinModule || profile.p2.x < xMaxModule) {
							continue;
						}

						if(plantProps.GridFieldHasModule(i, j)) {
							if(i > 0 && plantProps.GridFieldHasModule(i - 1, j)) {
								mountingResult.MidClampPositions.Add(
										new Vector3(xMinModule - .5 * plantProps.DistanceX,
													profile.p1.y, z));
							} else {
								mountingResult.EndClampPositions.Add(
									new Vector3(xMinModule, profile.p1.y, z, false));
							}
							if(i == plantProps.CountX - 1 ||
								!plantProps.GridFieldHasModule(i + 1, j)) {
								mountingResult.EndClampPositions.Add(
									new Vector3(xMaxModule, profile.p1.y, z, true));
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Puts two clamps on each horizontal row boundary, at one fifth and four fifths of the
		/// module width, shifted down by half the clamp width. Offset is not applied. Between two
		/// modules stacked one above the other the clamps are mid clamps. A bottom module edge gets
		/// end clamps moved by EndClampOffset.x, and the top of the grid gets end clamps one height
		/// plus clamp width higher.
		/// </summary>
		protected void ComputeModuleClampsHoriTop(double z, double midClampWidth) {
			double overallPlantWidth = plantProps.GetPlantWidth(panelProps, false);
			double overallPlantHeight = plantProps.GetPlantHeight(panelProps, false);
			double width = panelProps.Width;
			double height = panelProps.Height;
			// Example: width 1.0 puts the clamps 0.2 and 0.8 from the module's left edge.
			double distanceBetweenClamps = width / 5;

			for(int i = 0; i < plantProps.CountX; ++ i) {
				double xStart = -0.5 * overallPlantWidth + (width * i) +    //left:
							(plantProps.DistanceX * i);                     //module position
				for(int j = 0; j < plantProps.CountY; ++ j) {
					double yStart = -midClampWidth / 2 + -0.5 * overallPlantHeight +                  //left:
						(height * j) + (plantProps.DistanceY * j);                     // module position

					// Despite its name, this flag says whether the current cell has a module; the
					// lower flag checks the cell below it.
					bool thereIsUpperField = plantProps.GridFieldHasModule(i, j);
					bool thereIsLowerField = plantProps.GridFieldHasModule(i, j - 1);
					if(thereIsUpperField) {
						if(thereIsLowerField) {
							mountingResult.MidClampPositions.Add(new Vector3(xStart + distanceBetweenClamps,    yStart, z, Math.HalfPi));
							mountingResult.MidClampPositions.Add(new Vector3(xStart + distanceBetweenClamps * 4, yStart, z, Math.HalfPi));
						} else {
							mountingResult.EndClampPositions.Add(new Vector3(xStart + distanceBetweenClamps,    yStart + midClampWidth/2 +
									plantProps.MountingData.EndClampOffset.x, z, -Math.HalfPi));
							mountingResult.EndClampPositions.Add(new Vector3(xStart + distanceBetweenClamps * 4, yStart + midClampWidth/2 +
									plantProps.MountingData.EndClampOffset.x, z, -Math.HalfPi));
						}
					} else if(thereIsLowerField) {
						mountingResult.EndClampPositions.Add(new Vector3(xStart + distanceBetweenClamps,    yStart, z, Math.HalfPi));
						mountingResult.EndClampPositions.Add(new Vector3(xStart + distanceBetweenClamps * 4, yStart, z, Math.HalfPi));
					}
					if(j == plantProps.CountY - 1 && thereIsUpperField) {
						mountingResult.EndClampPositions.Add(new Vector3(xStart + distanceBetweenClamps,    yStart + height + midClampWidth, z,
																			Math.HalfPi));
						mountingResult.EndClampPositions.Add(new Vector3(xStart + distanceBetweenClamps * 4, yStart + height + midClampWidth, z,
																			Math.HalfPi));
					}
				}
			}
		}

		/// <summary>
		/// The vertical form of ComputeModuleClampsHori. It reads ProfileAxesV from the result, so
		/// it must run after the vertical axes have been stored. Clamps go in the middle of the gap
		/// below a module that has a module under it, and otherwise at the module's lower edge. A
		/// module with nothing above also gets one at its upper edge.
		/// </summary>
		protected void ComputeModuleClampsVert(double z) {
			double overallPlantWidth    = plantProps.GetPlantWidth(panelProps, false);
			double overallPlantHeight   = plantProps.GetPlantHeight(panelProps, false);
			double width                = panelProps.Width;
			double height               = panelProps.Height;

			for(int i = 0; i < plantProps.CountX; ++ i) {
				double xMinModule = -0.5 * overallPlantWidth +                  // left:
							(width * i) + (plantProps.DistanceX * i) +          // module position
												plantProps.Offset.x;
				double xMaxModule = -0.5 * overallPlantWidth +                  // left:
							(width * (i + 1)) + (plantProps.DistanceX * i) +    // module position
												plantProps.Offset.x;
				for(int j = 0; j < plantProps.CountY; ++ j) {
					double yMinModule = -0.5 * overallPlantHeight +         // lower:
						(height * j) + (plantProps.DistanceY * j) +         // module position
												plantProps.Offset.y;
					double yMaxModule = -0.5 * overallPlantHeight +         // lower:
						(height * (j + 1)) + (plantProps.DistanceY * j) +   // module position
												plantProps.Offset.y;
					foreach(var profile in mountingResult.ProfileAxesV) {
						//inside x position:
						if(profile.p1.x < xMinModule || profile.p1.x > xMaxModule ||
							profile.p1.y > yMinModule || profile.p2.y < yMaxModule) {
							continue;
						}

						if(plantProps.GridFieldHasModule(i, j)) {
							if(plantProps.GridFieldHasModule(i, j - 1)) {
								mountingResult.MidClampPositions.Add(
										new Vector3(profile.p1.x,
													yMinModule - .5 * plantProps.DistanceY,
													z, Math.HalfPi));
							} else {
								mountingResult.EndClampPositions.Add(
									new Vector3(profile.p1.x, yMinModule, z, -Math.HalfPi));
							}
						}
						if(plantProps.GridFieldHasModule(i, j) && (j == plantProps.CountY - 1 ||
							!plantProps.GridFieldHasModule(i, j + 1))) {
							mountingResult.EndClampPositions.Add(
								new Vector3(profile.p1.x, yMaxModule, z, Math.HalfPi));
						}
					}
				}
			}
		}
		/// <summary>
		/// Puts two clamps on each vertical column boundary, at one third and two thirds of the
		/// module height, shifted left by half the clamp width. A boundary between two modules gets
		/// mid clamps, a left edge gets end clamps, and a boundary with a module only on its left
		/// or at the last column gets rotated end clamps.
		/// </summary>
		protected void ComputeModuleClampsVertTop(double z, double midClampWidth) {
			double overallPlantWidth = plantProps.GetPlantWidth(panelProps, false);
			double overallPlantHeight = plantProps.GetPlantHeight(panelProps, false);
			double width = panelProps.Width;
			double height = panelProps.Height;
			double distanceBetweenClamps = height / 3;

			for(int i = 0; i < plantProps.CountX; ++ i) {
				double xMinModule = -midClampWidth / 2 + -0.5 * overallPlantWidth +                  // left:
							(width * i) + (plantProps.DistanceX * i);                                   // module position
				for(int j = 0; j < plantProps.CountY; ++ j) {
					double yMinModule = -0.5 * overallPlantHeight +                                     // lower:
										(height * j) + (plantProps.DistanceY * j);

					if(plantProps.GridFieldHasModule(i, j)) {
						if(plantProps.GridFieldHasModule(i - 1, j)) {
							mountingResult.MidClampPositions.Add(new Vector3(xMinModule, yMinModule + distanceBetweenClamps, z));
							mountingResult.MidClampPositions.Add(new Vector3(xMinModule, yMinModule + distanceBetweenClamps * 2, z));
						} else {
							mountingResult.EndClampPositions.Add(new Vector3(xMinModule + midClampWidth / 2, yMinModule + distanceBetweenClamps, z));
							mountingResult.EndClampPositions.Add(new Vector3(xMinModule + midClampWidth / 2, yMinModule + distanceBetweenClamps * 2, z));
						}
					} else if(plantProps.GridFieldHasModule(i - 1, j)) {
						mountingResult.EndClampPositions.Add(new Vector3(xMinModule, yMinModule + distanceBetweenClamps, z, Math.QuarterPi * 2));
						mountingResult.EndClampPositions.Add(new Vector3(xMinModule, yMinModule + distanceBetweenClamps * 2, z, Math.QuarterPi * 2));
					}
					if(i == plantProps.CountX - 1 && plantProps.GridFieldHasModule(i, j)) {
						mountingResult.EndClampPositions.Add(new Vector3(xMinModule + width + midClampWidth, yMinModule + distanceBetweenClamps, z, Math.QuarterPi * 2));
						mountingResult.EndClampPositions.Add(new Vector3(xMinModule + width + midClampWidth, yMinModule + distanceBetweenClamps * 2, z, Math.QuarterPi * 2));
					}
				}
			}
		}

		/// <summary>
		/// Merges every occupied cell, widened by half the gaps on each side and centred on the
		/// plant size, into plantBounds. Example: width 1.0, gap 0.1 and plant width 2.1 give -1.1
		/// to 0 for i=0. With no modules, min stays at MaxValue and max at MinValue.
		/// </summary>
		protected virtual void ComputePlantBounds() {
			if(plantBounds == null) {
				plantBounds = new BBox2();
			}
			plantBounds.min.x = Double.MaxValue;
			plantBounds.min.y = Double.MaxValue;
			plantBounds.max.x = Double.MinValue;
			plantBounds.max.y = Double.MinValue;

			double width	= panelProps.Width;
			double height	= panelProps.Height;
			double moduleW  = plantProps.GetPlantWidth(panelProps, false);
			double moduleH  = plantProps.GetPlantHeight(panelProps, false);

			for(int i = 0; i < plantProps.CountX; ++ i) {
				for(int j = 0; j < plantProps.CountY; ++ j) {
					if(plantProps.GridFieldHasModule(i, j)) {
						double minX = width * (i + 0) + plantProps.DistanceX * (i - 0.5) - 0.5 * moduleW;
						double maxX = width * (i + 1) + plantProps.DistanceX * (i + 0.5) - 0.5 * moduleW;
						double minY = height * (j + 0) + plantProps.DistanceY * (j - 0.5) - 0.5 * moduleH;
						double maxY = height * (j + 1) + plantProps.DistanceY * (j + 0.5) - 0.5 * moduleH;
						if(plantBounds.min.x > minX) {
							plantBounds.min.x = minX;
						}
						if(plantBounds.min.y > minY) {
							plantBounds.min.y = minY;
						}
						if(plantBounds.max.x < maxX) {
							plantBounds.max.x = maxX;
						}
						if(plantBounds.max.y < maxY) {
							plantBounds.max.y = maxY;
						}
					}
				}
			}
		}

		/// <summary>
		/// Shrinks the axes of all fields into a list in which overlapping or touching axes are
		/// joined. Axes that join nothing are added by reference.
		/// </summary>
		protected static Line3List MergeProfileAxes(List<List<PlantGridField>> allAxisV) {
			var vertexAttachAxesV = new Line3List();
			foreach(var axis in allAxisV) {
				for(int i = 0; i < axis.Count; ++ i) {
					foreach(var rawAxis in axis[i].Axes) {
						bool unique = false;
						// An axis at the same x that contains, or is contained by, an existing one
						// collapses to the longer one. An axis touching an existing end extends that axis in place,
						// so entries of the input fields are modified.
						foreach(var tempMergeAxis in vertexAttachAxesV) {
							if(Math.Abs(tempMergeAxis.p1.x - rawAxis.p1.x) < UtilDefines.EPSILON) {
								if((tempMergeAxis.p1.y >= rawAxis.p1.y && tempMergeAxis.p2.y <= rawAxis.p2.y) ||
									(rawAxis.p1.y >= tempMergeAxis.p1.y && rawAxis.p2.y <= tempMergeAxis.p2.y)) { //this axis is already there
									if(rawAxis.p1.y < tempMergeAxis.p1.y) {
										tempMergeAxis.p1 = new Vector3(rawAxis.p1);
									}
									if(rawAxis.p2.y > tempMergeAxis.p2.y) {
										tempMergeAxis.p2 = new Vector3(rawAxis.p2);
									}
									unique = true;
									break;
								}
							}
							// These end-point tests run for every stored axis, whether or not its
							// x matched, and join axes whose ends coincide.
							if(tempMergeAxis.p2.NearEqual(rawAxis.p1)) {
								tempMergeAxis.p2 = new Vector3(rawAxis.p2);
								unique = true;
								break;
							}
							if(tempMergeAxis.p1.NearEqual(rawAxis.p2)) {
								tempMergeAxis.p1 = new Vector3(rawAxis.p1);
								unique = true;
								break;
							}
						}
						if(!unique) {
							vertexAttachAxesV.Add(rawAxis);
						}
					}
				}
			}

			return vertexAttachAxesV;
		}

		/// <summary>
		/// Checks horizontal axes against the rafters at the start (checkStart) or at the end,
		/// moving axis ends in place onto a reachable rafter. It then tests the found points and
		/// the axes against the plant's openings. Returns false when the field was recorded as
		/// invalid, and true for an empty axis list.
		/// </summary>
		protected bool FindInvalidPositionsH(Line3List rafter, Line3List axes, int xField, int yField,
												double maxAllowedExtend, bool checkStart = true) {
			if(axes.Count == 0) {
				return true;
			}

			if(rafter.Count > 1) {
				if(Math.Abs(rafter[0].p1.x - rafter[1].p1.x) < UtilDefines.EPSILON) {
					return FindInvalidAxis(axes, xField, yField, false);
				}
				var slope = rafter[0].Slope;
				if((Math.Abs(slope) - Double.MaxValue) > UtilDefines.EPSILON) {   //vertical line
					return FindInvalidAxis(axes, xField, yField, false);
				}
			}else {
				//nothing there:
				return FindInvalidAxis(axes, xField, yField, false);
			}

			var foundRafter = new List<Vector3>();
			var foundAxis = new List<Line3>();
			// With checkStart, every path of this branch ends in continue, break or return, so the
			// end check below runs only when checkStart is false.
			for(int i = 0; i < rafter.Count; ++ i) {
				var rafterTemp = rafter[i];
				if(checkStart) {
					if(rafterTemp.p1.x <= axes[0].p1.x) {
						continue;
					}
					// The first rafter past the start is within reach, so the axes keep their
					// start.
					if((rafterTemp.p1.x - axes[0].p1.x) <= maxAllowedExtend) {
						break;
					}

					if(i == 0) {
						AddInvalidField(new[] { xField, yField });
						return false;
					}
					// Out of reach: all axes start MinExtensionHori before the previous rafter,
					// and that rafter is recorded as a found point on each axis.
					foreach(var axis in axes) { //add foundRafter last possible position
						axis.p1.x = rafter[i - 1].p1.x - mountingData.MinExtensionHori;
						foundRafter.Add(new Vector3(rafter[i - 1].p1.x, axis.p1.y, rafter[i - 1].p1.z));
					}
					foundAxis.Add(rafter[i - 1]);
					break;
				}
				// The first rafter past the axis end decides. If the previous rafter is within
				// reach of the end, nothing changes; otherwise the axes end MinExtensionHori past
				// this rafter.
				if(rafterTemp.p1.x > axes[0].p2.x) {
					if(i == 0) {
						AddInvalidField(new[] { xField, yField});
						return false;
					}
					if((axes[0].p2.x - rafter[i - 1].p1.x) <= maxAllowedExtend) {
						break;
					}
					foreach(var axis in axes) {		  //add foundRafter last possible position
						axis.p2.x = rafter[i].p1.x + mountingData.MinExtensionHori;
						foundRafter.Add(new Vector3(rafter[i].p1.x, axis.p1.y, rafter[i].p1.z));
					}
					foundAxis.Add(rafter[i]);
					break;
				}
			}

			// Check if roof parts are really below axes!
			// Check if profil intersect with roof part
			var exampleStaticPlant = ((CyDialogData)plantProps).Parent as BaseSolarPlant;
			if(exampleStaticPlant != null) {
				var validFoundRafter = new List<Vector3>();
				foreach(var point2 in foundRafter) {
					Vector2 pm = new Vector2(point2);
					// A point counts as covered when its y lies within a found rafter's y range,
					// or when no rafter was found.
					bool offsetFound = foundAxis.Count <= 0;
					foreach(var rafter2 in foundAxis) {
						if(pm.y >= rafter2.p1.y && pm.y <= rafter2.p2.y) {
							offsetFound = true;
							break;
						}
					}
					if(!offsetFound) {
						AddInvalidField(new[] { xField, yField });
					}
					else {
						validFoundRafter.Add(point2);
					}
				}
				// Check if points are inside holes (pass openings):
				var holeContour = exampleStaticPlant.GetHoles2();
				foreach(var point2 in validFoundRafter) {
					foreach(var tempHole in holeContour) {
						var tempPos = new Vector2(point2);
						if(tempHole.IsPointInside(tempPos, true)) {
							AddInvalidField(new[] { xField, yField });
							return false;
						}
					}
				}
				// Check if lines cut holes:
				foreach(var tempLine3 in axes) {
					foreach(var tempHole in holeContour) {
						var tempLine = new Line2(tempLine3);
						if(tempHole.IntersectLine(tempLine).Count > 0) {
							AddInvalidField(new[] { xField, yField });
							return false;
						}
					}
				}
			}
			return FindInvalidAxis(axes, xField, yField, false);
		}

		/// <summary>
		/// Returns true for any input, so every call through this overload reports true.
		/// </summary>
		bool FindInvalidAxis(Line3List axes, int xField, int yField, bool checkOnly) {
			return true;
		}

		/// <summary>
		/// Each profile axis must start at one of the rafter positions within EPSILON. The first
		/// axis that does not marks the field invalid and returns false.
		/// </summary>
		protected bool CheckVerticalRafterAndAxis(Line3List profileAxes, int xField, int yField, List<double> rafters) {
			foreach(var axis in profileAxes) {
				if(!rafters.Any(rafter => Math.Abs(rafter - axis.p1.x) <= UtilDefines.EPSILON)) {
					AddInvalidField(new[] { xField, yField });
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Makes two copies of the axis, offset by half the profile width to either side: along x
		/// for a vertical axis, along y for a horizontal one. If either copy crosses an opening it
		/// returns true, and unless checkOnly is set it records the field as invalid.
		/// </summary>
		protected bool FindInvalidAxis(Line3 profileAxis, int xField, int yField, bool checkOnly) {
			// Check if roof parts are really below axes!
			var exampleStaticPlant = ((CyDialogData)plantProps).Parent as BaseSolarPlant;
			var horiProfile = new Line3List();
			var leftHoriLine = new Line3(profileAxis);
			var rightHoriLine = new Line3(profileAxis);
			// An axis counts as vertical when its end points differ in y.
			bool profileVertical = Math.Abs(profileAxis.p1.y - profileAxis.p2.y) > UtilDefines.EPSILON;
			var offsetProfile = (profileVertical ? mountingData.ProfileWidthV : mountingData.ProfileWidthH) / 2;
			leftHoriLine.Translate(profileVertical ? offsetProfile : 0.0,
									!profileVertical ? offsetProfile : 0.0, 0);
			rightHoriLine.Translate(profileVertical ? -offsetProfile : 0.0,
									!profileVertical ? -offsetProfile : 0.0, 0);
			horiProfile.Add(leftHoriLine);
			horiProfile.Add(rightHoriLine);

			// Check if profil intersect with openings:
			if(exampleStaticPlant != null) {
				var holeContour = exampleStaticPlant.GetHoles2();
				foreach(var opening in horiProfile) {
					foreach(var tempHole in holeContour) {
						var hPoly2d = new Line2(opening);
						if(tempHole.IntersectLine(hPoly2d).Count > 0) {
							if(!checkOnly) {
								AddInvalidField(new[] { xField, yField });
							}
							return true;
						}
					}
				}
				// With the list overload returning true, a pass with no opening hit returns false.
				return !FindInvalidAxis(horiProfile, xField, yField, checkOnly);
			}
			return false;
		}

		/// <summary>
		/// Records a field index once only. A new entry also sets the rebuild flag.
		/// </summary>
		protected void AddInvalidField(int[] invalidField) {
			if(!FindInvalidField(invalidField)) {
				mExtendedParent.InvalidIndizies.Add(invalidField);
				mNeedRebuild = true;
			}
		}

		/// <summary>
		/// Fields are compared by their first two entries, x and y.
		/// </summary>
		protected bool FindInvalidField(int[] invalidField) {
			return mExtendedParent.InvalidIndizies.Any(b => b[0] == invalidField[0] && b[1] == invalidField[1]);
		}

		/// <summary>
		/// Collects the axes of all non-virtual fields. MergeLines joins them along the direction
		/// chosen by vertical.
		/// </summary>
		protected Line3List MergeAxes(List<List<PlantGridField>> fields, bool vertical) {
			var mergingSourceList = new Line3List();
			foreach(var list in fields) {
				foreach(var field in list) {
					if(field.IsVirtual) {
						continue;
					}
					foreach(var line in field.Axes) {
						mergingSourceList.Add(line);
					}
				}
			}

			return Line3List.MergeLines(mergingSourceList, vertical);
		}

		/// <summary>
		/// Links a field to its four neighbours in the [x][y] grid, leaving null at the grid edges.
		/// </summary>
		protected void SetNearbyFields(PlantGridField currentField, List<List<PlantGridField>> allFields) {
			currentField.LastFieldX = (currentField.X > 0) ? allFields[currentField.X - 1][currentField.Y] : null;
			currentField.NextFieldX = (currentField.X < allFields.Count - 1) ? allFields[currentField.X + 1][currentField.Y] : null;
			currentField.LastFieldY = (currentField.Y > 0) ? allFields[currentField.X][currentField.Y - 1] : null;
			currentField.NextFieldY = (currentField.Y < allFields[currentField.X].Count - 1) ? allFields[currentField.X][currentField.Y + 1] : null;
		}

		/// <summary>
		/// Reports whether a new invalid field was recorded. Callers can reset it through the
		/// setter.
		/// </summary>
		public bool NeedRebuild {
			get { return mNeedRebuild; }
			set { mNeedRebuild = value; }
		}
	}
}
