/*
 * Turns a roof solar plant's module grid and its rafters into mounting geometry: anchor axes,
 * profile axes and the largest real gap between anchors. One lazily created instance is used.
 * InitializeContext must run before ComputeMountingResult, which reads the roof properties it
 * stores, and ComputeModuleClampPositions reads the profile axes that ComputeMountingResult fills.
 * ComputeMountingResult resets the recorded anchor distances, picks a layout from the profile
 * direction and which profiles exist, and runs that layout. The dual layouts build one field per
 * grid cell, place anchor axes per field, merge them into anchors and profiles in the shared
 * mounting result, then pass crossing positions to SetOverhangInfo.
 */
#pragma warning disable 1591
using System.Collections.Generic;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo3D.Primitives;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Plants;
using Math = Torvolio.CyMath.Util;

namespace Torvolio.PlugIns.SolarPlants
{
	public class RafterMountingSystems : BaseRafterMountingSystems
	{
        /// <summary>
        /// Set by InitializeContext; SystemType, ComputeMountingResult and the layouts dereference
        /// it, so it must be set before they run.
        /// </summary>
        private BaseRoofSolarPlantProperties roofSolarPlantProps;

	    private static RafterMountingSystems instance;
	    private static readonly object syncRoot = new object();
	    protected RafterMountingSystems() { }
	    /// <summary>
	    /// Creates the instance on first access; later reads return the same object.
	    /// </summary>
	    internal static RafterMountingSystems Instance
	    {
	        get
	        {
	            // Unlocked fast path; the null check is repeated under the lock in
	            // TryRegisterSingleton, so two threads racing here still create only one instance.
	            if (instance == null)
                    TryRegisterSingleton(typeof(RafterMountingSystems));

                return instance;
	        }
	    }

	    private static void TryRegisterSingleton(System.Type type)
	    {
	        lock (syncRoot)
	        {
	            if (instance == null)
	            {
	                var constructors = type.GetConstructors();		//1.Hämta typens alla "schyssta" (inte protected eller private etc) konstruktorer.
	                // GetConstructors returns only public instance constructors, so the protected
	                // constructor gives a length of zero and no exception.
	                if (constructors.Length != 0)
	                    throw new BaseInvalidOperationException(string.Format("{0} has at least one accessible constructor! This makes singleton behavior impossible.", type.Name));

	                // The true argument lets Activator use the non-public constructor.
	                instance = (RafterMountingSystems)(System.Activator.CreateInstance(type, true));
	            }
	        }
	    }

	    internal bool IsReadyForMounting
	    {
	        get
	        {
	            // All five values come from the base context; each must be non-null before
	            // mounting can be computed.
	            return panelProps != null
	                && plantProps != null
	                && rafterAxes != null
	                && mountingData != null
	                && mountingResult != null;
	        }
	    }

	    protected override MountingSystemType SystemType
		{
			get
			{
				// Standard and dual layouts differ by which profile definitions exist. For
				// example, Horizontal with ProfileV null gives StandardHorizontalMounted, and
				// Horizontal with both profiles set gives DualHorizontalMounted. Horizontal with
				// only ProfileV set matches no case and falls through to NotDefined.
				if (roofSolarPlantProps.ProfileDirection == MountingDirection.Horizontal
				    && mountingData.ProfileV == null)
				    return MountingSystemType.StandardHorizontalMounted;
                
                if (roofSolarPlantProps.ProfileDirection == MountingDirection.Vertical
				    && mountingData.ProfileH == null)
				    return MountingSystemType.StandardVerticalMounted;
                
                if (roofSolarPlantProps.ProfileDirection == MountingDirection.Horizontal
				    && mountingData.ProfileH != null && mountingData.ProfileV != null)
				    return MountingSystemType.DualHorizontalMounted;
                
                if (roofSolarPlantProps.ProfileDirection == MountingDirection.Vertical
				    && mountingData.ProfileH != null && mountingData.ProfileV != null)
				    return MountingSystemType.DualVerticalMounted;
                
                return MountingSystemType.NotDefined;
			}
		}
        
		public void InitializeContext(BaseSolarPanelProperties solarPanelProps, BaseSolarPlantProperties
            solarPlantProps, BaseRoofSolarPlantProperties roofSolarProfileProps, Line3List localRafterAxes,
            double plantDepthOffset)
		{
		    base.InitializeContext(solarPanelProps, solarPlantProps, roofSolarProfileProps, localRafterAxes,
		        plantDepthOffset);
			// Kept as the more specific roof type, because the layouts read and write roof-only
			// members such as ProfileDirection and RealAnchorDistanceLower/Upper.
			roofSolarPlantProps = roofSolarProfileProps;
		}

		public override void ComputeMountingResult(Poly2 currentMountingArea)
		{
			base.ComputeMountingResult(currentMountingArea);
			ComputePlantBounds();
			
			// Both real anchor distances are set to zero before the layout runs, because
			// SetOverhangInfo can only raise them; without the reset, values from an earlier
			// computation would remain.
			roofSolarPlantProps.UpdateProperties(panelProps, plantProps, true);
			roofSolarPlantProps.RealAnchorDistanceLower = 0;
			roofSolarPlantProps.RealAnchorDistanceUpper = 0;

            switch (SystemType)
            {
                case MountingSystemType.StandardHorizontalMounted:
                    StandardHorizontalMounted();
                    break;

                case MountingSystemType.StandardVerticalMounted:
                    StandardVerticalMounted(0.5, mountingData.MaxAnchorDistanceVert);
                    break;
                
                case MountingSystemType.DualHorizontalMounted:
                    DualHorizontalMounted();
                    break;

                case MountingSystemType.DualVerticalMounted:
                    DualVerticalMounted();
                    break;

                default:
                    Logging.Log(this, "Mounting system not implemented.");
                    break;
            }
        }

		public void ComputeModuleClampPositions()
		{
			// Clamp height: from the bottom of the panel at -Depth - parentDepthOffset, up by the
			// anchor height and the construction depth.
			double lowerAreaBorder = -panelProps.Depth - parentDepthOffset + mountingData.AnchorHeight +
				mountingData.MountingConstructionDepth;

			switch (SystemType)
			{
				// Clamps go on the upper profile layer. That is the horizontal profiles for
				// StandardHorizontal and DualVertical, whose ProfileAxesH are filled by
				// ComputeMountingResult, and the vertical profiles for the other two layouts.
				case MountingSystemType.StandardHorizontalMounted:
				case MountingSystemType.DualVerticalMounted:
                    ComputeModuleClampsHori(lowerAreaBorder, mountingResult.ProfileAxesH);
					break;
				
				case MountingSystemType.StandardVerticalMounted:
				case MountingSystemType.DualHorizontalMounted:
                    ComputeModuleClampsVert(lowerAreaBorder);
					break;

				default:
					Logging.Log(this, "ModuleClamps computation not implemented.");
					break;
			}
		}

        private void StandardHorizontalMounted()
        {
            // Without a mounting area or bounds there is nothing to lay out, and the result stays
            // as the base computation left it.
            if (mountingArea == null || areaBounds == null)
                return;

            base.StandardHorizontalMounted(0.5, mountingData.MaxAnchorDistanceHori, -1);
        }

        private void DualHorizontalMounted()
	    {
            // At least two rafters are needed before the per-column rafter spacing can be
            // measured.
            if (mountingArea == null || areaBounds == null || rafterAxes.Count < 2)
				return;
			
			double lowerAreaBorder = -0.5 * panelProps.Depth - parentDepthOffset;
			double plantHeight = plantProps.GetRealPlantHeight(panelProps);
			double anchorZ = lowerAreaBorder + mountingData.AnchorHeight;

			// Counts anchors along the plant height with the smallest and the largest end
			// extension. Example: height 5, MinExtensionVert 0.2, MaxExtensionVert 0.5, spacing
			// 1.2 gives ceil(4.6/1.2)=4 and ceil(4.0/1.2)=4; the counts are equal, so half of
			// MaxExtensionVert (0.25) is used.
			int anchorAmount = (int)System.Math.Ceiling((plantHeight - 2 * mountingData.MinExtensionVert) / mountingData.MaxAnchorDistanceVert);
			int anchorAmountBack = (int)System.Math.Ceiling((plantHeight - 2 * mountingData.MaxExtensionVert) / mountingData.MaxAnchorDistanceVert);

			double currentMaxExtensionVert = anchorAmount > anchorAmountBack ? mountingData.MaxExtensionVert : (mountingData.MaxExtensionVert / 2);
			// Distance from a row's bottom edge to its first anchor axis, and from its top edge to
			// its last.
			double anchorStartOffset = mountingData.MaxExtensionVert - mountingData.MinExtensionVert;
			double anchorOffset = mountingData.MaxAnchorDistanceVert;
			
			//compute y - axes
			List<List<PlantGridField>> yAxes = new List<List<PlantGridField>>(plantProps.CountY);

			// The start indices begin at the grid counts and the end indices at zero, so the first
			// cell that holds a module sets all four and the loops below cover only the occupied
			// bounding box.
			int indexXstart = plantProps.CountX;
			int indexYstart = plantProps.CountY;
			int indexXend = 0;
			int indexYend = 0;
			
			for (int i = 0; i < plantProps.CountX; ++i)
			{
				List<PlantGridField> tempList = new List<PlantGridField>(plantProps.CountX);
				
				for (int j = 0; j < plantProps.CountY; ++j)
				{
					if (plantProps.GridFieldHasModule(i, j))
					{
						if (indexXstart > i)
							indexXstart = i;

						if (indexYstart > j)
							indexYstart = j;

						if (indexXend < i)
							indexXend = i;

						if (indexYend < j)
							indexYend = j;
					}

					// A field is created for every cell, empty or not, so yAxes[x][y] can be
					// indexed directly by grid position.
					tempList.Add(new PlantGridField(i, j));
				}

				yAxes.Add(tempList);
			}

			// Spans one column pitch: the left edge of the first occupied column up to where the
			// next column starts.
			double currentWorldPositionLeft = plantProps.GetGridFieldCenter(panelProps, indexXstart, indexYstart).x
				- panelProps.Width / 2;
			double currentWorldPositionRight = currentWorldPositionLeft + panelProps.Width + plantProps.DistanceX;
			double extensionDistance = 0;
			
			GetRafterPositions(currentWorldPositionLeft, currentWorldPositionRight,
                mountingData.MaxExtensionHori, out extensionDistance);
			// Rounds MaxAnchorDistanceHori down to a whole multiple of the rafter spacing, but
			// never below one spacing. Example: spacing 0.8 and maximum 2.0 give a ratio of 2.5,
			// so 2 × 0.8 = 1.6, and the next branch sets MaxExtensionHori to 0.25 × 1.6 = 0.4.
			double tempDist = mountingData.MaxAnchorDistanceHori / extensionDistance;

			if (tempDist < 1.0)
				tempDist = extensionDistance;
			else
				tempDist = extensionDistance * System.Math.Floor(tempDist);

			// This overwrites MaxExtensionHori in the shared mounting data, and the calls below
			// read the new value.
			if (tempDist <= 1.0)
				mountingData.MaxExtensionHori = 0.15 * tempDist;
			else if (tempDist <= 2.0)
				mountingData.MaxExtensionHori = 0.25 * tempDist;
			else
				mountingData.MaxExtensionHori = 0.5;
			
			double tempAnchorPos = -0.5 * plantHeight + currentMaxExtensionVert;
			Line3List tempProfileAxesV = new Line3List();

			//iterate over x - axes
			for (int x = indexXstart; x <= indexXend; ++x)
			{
				//iterate over current plant field
				for (int y = indexYstart; y <= indexYend; ++y)
				{
					// Fields are indexed by column index x, then row index y; lower/upper
					// neighbours are along x and left/right along y.
					PlantGridField currentField = yAxes[x][y];

					SetNearbyFields(currentField, yAxes);
					
					//define basic values
                    bool hasModule = plantProps.GridFieldHasModule(x, y);
					bool lowerNeighbour = (x > 0) && plantProps.GridFieldHasModule(x - 1, y);
					bool upperNeighbour = (plantProps.CountX > x + 1) && plantProps.GridFieldHasModule(x + 1, y);
					// A module at y+1 that is recorded as an invalid field is treated as missing,
					// so this cell closes its own anchor run.
					bool rightNeighbour = (plantProps.CountY > y + 1) && plantProps.GridFieldHasModule(x, y + 1)
					    && !FindInvalidField(x, y + 1);
					bool leftNeighbour = (y > 0) && plantProps.GridFieldHasModule(x, y - 1);

				    double bottomPos = plantProps.GetGridFieldCenter(panelProps, x, y).y - panelProps.Height / 2.0;
				    double topPos = plantProps.GetGridFieldCenter(panelProps, x, y).y +
				                        panelProps.Height / 2.0 + plantProps.DistanceY;
					double leftPos = plantProps.GetGridFieldCenter(panelProps, x, y).x - panelProps.Width / 2.0;				
					// With DistanceRatioHori r and width W, the axis ends sit (W - rW)/2 in from
					// each panel edge. Example: W 1.0 and r 0.6 give rightPos2 0.2 and rightPos
					// 0.8.
					double rightPos = (mountingData.DistanceRatioHori * panelProps.Width)
						+ ( ( panelProps.Width - (mountingData.DistanceRatioHori * panelProps.Width) ) / 2);
					double rightPos2 = ( panelProps.Width - (mountingData.DistanceRatioHori * panelProps.Width) ) / 2;

					double tempLeftInner = leftPos;											//y - line position on the left

					//compute left position - angled (without shift)
				    //check left neighbour
					if (!lowerNeighbour)
					{
						// Top-aligned profiles extend outward past the column edge by half the
						// profile width plus the minimum overhang; otherwise the axis starts inset
						// by rightPos2.
						if (mountingData.IsProfileTopAligned)
							tempLeftInner -= (mountingData.ProfileWidthH / 2 + mountingData.MinExtensionHori);
						else
                            tempLeftInner += rightPos2;
					}

					double tempRightInner;													//y - line position on the right
					// The axis reaches across the gap into the next column unless that column is
					// empty and profiles are not top-aligned.
					if (!upperNeighbour && !mountingData.IsProfileTopAligned)
						tempRightInner = leftPos + rightPos;
					else
						tempRightInner = leftPos + panelProps.Width + plantProps.DistanceX;
					
					if (y == indexYstart)
					{
						// tempAnchorPos is reset only in the first row of each column; in later
						// rows it carries over, so the regular spacing continues across row
						// boundaries.
						tempAnchorPos = bottomPos + anchorStartOffset;
						currentField.AddAxis(new Line3(tempLeftInner, tempAnchorPos, anchorZ, tempRightInner,
                            tempAnchorPos, anchorZ), !hasModule);
					}
					
					// Adds axes every anchorOffset while the next one still fits below this row's
					// top edge.
					while (tempAnchorPos + anchorOffset <= topPos)
					{
						tempAnchorPos += anchorOffset;
						currentField.AddAxis(new Line3(tempLeftInner, tempAnchorPos, anchorZ, tempRightInner,
                            tempAnchorPos, anchorZ), !hasModule);
					}
					
					if (y == indexYend)
					{
						// Closes the last row. Example: topPos 5, anchorStartOffset 0.3 and
						// tempAnchorPos 4.5 leave 0.2. That is under half of 1.2, so the axis goes
						// at topPos - MinExtensionVert rather than at 4.7.
						double remainingHeight = (topPos - anchorStartOffset) - tempAnchorPos;
						if (remainingHeight > 0)
						{
							tempAnchorPos = (remainingHeight < (anchorOffset / 2)) ? (topPos - mountingData.MinExtensionVert)
								: (topPos - anchorStartOffset);
							currentField.AddAxis(new Line3(tempLeftInner, tempAnchorPos, anchorZ, tempRightInner,
                                tempAnchorPos, anchorZ), !hasModule);
						}
					}

					//insert vertical axes - left side
					if ((y != indexYstart) && (!leftNeighbour && hasModule))
					{
						double tempY = bottomPos + anchorStartOffset;
						if (currentField.Axes.Count == 0 || currentField.Axes[0].p1.y > tempY)
						{
							double tempValue = (currentField.Axes.Count > 0 && (currentField.Axes[0].p1.y - tempY) < anchorOffset / 2)
								? (bottomPos + mountingData.MinExtensionVert) : (bottomPos + mountingData.MaxExtensionVert
                                    - mountingData.MinExtensionHori);

							// If the previous row's last axis reaches this row's bottom edge
							// (within 0.1), its height is reused so the rails line up. This
							// happens only if the next up to four columns show a non-virtual field
							// at y-1, or there is no upper neighbour, and FindInvalidAxis accepts
							// the axis.
							if (yAxes[x][y - 1].Axes.Count > 0 && yAxes[x][y - 1].LastAxis.p1.y > bottomPos - 0.1)
							{
								bool validField = !upperNeighbour;
                                if (!validField)
                                {
                                    for (int k = 1; k < 5; ++k)
                                    {
                                        if (k + x > indexXend)
                                            break;

                                        if (!yAxes[x + k][y - 1].IsVirtual)
                                        {
                                            validField = true;
                                            break;
                                        }
                                    }
                                }

                                if (validField)
                                {
                                    Line3 curAxis = new Line3(tempLeftInner, yAxes[x][y - 1].LastAxis.p1.y,
                                        anchorZ, tempRightInner, yAxes[x][y - 1].LastAxis.p1.y, anchorZ);
                                    if (!FindInvalidAxis(curAxis, x, y, true))
                                        tempValue = yAxes[x][y - 1].LastAxis.p1.y;
								}
							}

							// Inserting at index 0 keeps Axes ordered by ascending y, which
							// LastAxis and the Axes[0] checks rely on.
							currentField.Axes.Insert(0, new Line3(tempLeftInner, tempValue, anchorZ, tempRightInner,
                                tempValue, anchorZ));
						}
					}

					//insert vertical axes - right side
					if ((y != indexYend) && (!rightNeighbour && hasModule))
					{
						// A row that ends a module run needs an axis near its top edge when the
						// last axis sits below topPos - anchorStartOffset.
						double remainingHeight = 0;
						if (currentField.Axes.Count > 0)
							remainingHeight = (topPos - anchorStartOffset) - currentField.LastAxis.p1.y;

						if (currentField.Axes.Count == 0 || remainingHeight > 0)
						{
							double tempValue = remainingHeight > anchorOffset / 2 ? (topPos - anchorStartOffset)
                                : (topPos - mountingData.MinExtensionVert);
							bool usedOtherField = false;
							double tempPos = tempValue;
							// Prefers the height of the last axis of LastFieldX when it is not
							// below the planned value (with 1e-5 tolerance). Otherwise it takes
							// the next regular anchor step if that still fits under topPos + 0.1
							// and one of the next four columns has a module at y+1.
							if (currentField.LastFieldX != null && currentField.LastFieldX.LastAxis != null
								&& ( (currentField.LastFieldX.LastAxis.p1.y - tempValue) > -0.00001 ))
							{
								tempPos = currentField.LastFieldX.LastAxis.p1.y;
								usedOtherField = true;
							}
							else if (!usedOtherField && ( (tempAnchorPos + anchorOffset) < (topPos + 0.1) ))
							{
								for (int k = 1; k < 5; ++k)
								{
									if (x + k > indexXend)
										break;

									if (plantProps.GridFieldHasModule(x + k, y + 1))
									{
										usedOtherField = true;
										tempPos = tempAnchorPos + anchorOffset;
										break;
									}
								}								
							}
							
							if (usedOtherField)
							{
								Line3 curAxis = new Line3(tempLeftInner, tempPos, anchorZ, tempRightInner, tempPos, anchorZ);
								if (!FindInvalidAxis(curAxis, x, y, true))
									tempValue = tempPos;
							}

							currentField.Axes.Add(new Line3(tempLeftInner, tempValue, anchorZ, tempRightInner,
                                tempValue, anchorZ));
						}
					}

					// Only cells at a column edge are checked against the rafters; if
					// FindInvalidPositionsH rejects either side, the cell becomes virtual.
					if (( !(lowerNeighbour && upperNeighbour) ) && hasModule)
					{
						//compute invalid positions from other left and right mounting systems of the field
						if (!lowerNeighbour)
							hasModule = FindInvalidPositionsH(rafterAxes, currentField.Axes, x, y,
                                mountingData.MaxExtensionHori, true);

						if (!upperNeighbour)
							hasModule &= FindInvalidPositionsH(rafterAxes, currentField.Axes, x, y,
                                mountingData.MaxExtensionHori, false);

					}

					currentField.IsVirtual = !(hasModule);

    				// Collects the vertical module profiles per cell; they are merged into
    				// continuous lines after the loop.
    				tempProfileAxesV.AddRange(AddVerticalModuleProfiles(currentField, x, y, anchorZ,
                        bottomPos, topPos));
				}
			}
			
			//creating complete profiles and anchors

            AddAnchorsHorizontalAndAxes(MergeAxes(yAxes, false), lowerAreaBorder, 1, mountingData.MaxExtensionHori,
                false);
			
            // go through all profiles and set actual anchor distance
			tempProfileAxesV = Line3List.MergeLines(tempProfileAxesV, true, true);

            // Copies each merged line into the result, so later edits to the result do not change
            // tempProfileAxesV.
            foreach (Line3 line in tempProfileAxesV)
            {
                mountingResult.ProfileAxesV.Add(new Line3(line));
            }
			
			foreach (Line3 line in mountingResult.ProfileAxesV)
			{
				List<double> anchorPositions = new List<double>();
				
				foreach (Line3 anchorLine in mountingResult.ProfileAxesH)
				{
					// A horizontal axis counts as an anchor of this profile when its y lies within
					// the profile's y span and its x span covers the profile's x. This assumes
					// p1.y ≤ p2.y on the merged profile.
					if (anchorLine.p1.y >= line.p1.y && anchorLine.p1.y <= line.p2.y && anchorLine.p1.x <= line.p1.x
						&& anchorLine.p2.x >= line.p1.x)
					{
						anchorPositions.Add(anchorLine.p1.y);
					}
				}
				
				SetOverhangInfo(false, anchorPositions, line.p1.y, line.p2.y, mountingData.ProfileWidthV / 2);
			}
        }

	    private void DualVerticalMounted()
		{
            if (mountingArea == null || areaBounds == null)
			    return;
			
			double lowerAreaBorder = -0.5 * panelProps.Depth - parentDepthOffset;
			double anchorZ = lowerAreaBorder + mountingData.AnchorHeight;
            // Same offset as anchorStartOffset in the horizontal layout: the allowed distance
            // between a column edge and the nearest anchor axis.
            double anchorDistance = mountingData.MaxExtensionVert - mountingData.MinExtensionVert;
            
            List<double> tempPositions = new List<double>();

			//check for empty plant
			if (plantProps.CountX == 0 || plantProps.CountY == 0)
				return;
			
			//compute y - axes
			int indexXstart = plantProps.CountX;
			int indexYstart = plantProps.CountY;
			int indexXend = 0;
			int indexYend = 0;
			
			List<List<PlantGridField>> yAxes = new List<List<PlantGridField>>(plantProps.CountX);
			Line3List tempProfileAxesH = new Line3List();
			
			for (int i = 0; i < plantProps.CountX; ++i)
			{
				List<PlantGridField> tempList = new List<PlantGridField>(plantProps.CountX);
				
				for (int j = 0; j < plantProps.CountY; ++j)
				{
					if (plantProps.GridFieldHasModule(i, j))
					{
						if (indexXstart > i)
							indexXstart = i;

						if (indexYstart > j)
							indexYstart = j;

						if (indexXend < i)
							indexXend = i;

						if (indexYend < j)
							indexYend = j;
					}

					tempList.Add(new PlantGridField(i, j));
				}

				yAxes.Add(tempList);
			}

			double currentWorldPositionLeft = plantProps.GetGridFieldCenter(panelProps, indexXstart, indexYstart).x
				- panelProps.Width / 2;
			// The right end uses column indexXend at row 0, so it spans all occupied columns.
			double currentWorldPositionRight = plantProps.GetGridFieldCenter(panelProps, indexXend, 0).x
				+ panelProps.Width / 2;

			double extensionDistance = 0;
            List<double> rafterPositions = GetRafterPositions(currentWorldPositionLeft, currentWorldPositionRight,
                mountingData.MaxExtensionHori, out extensionDistance);
			
			if (rafterPositions.Count == 0)
				return;
			
			// Number of rafters stepped between anchored rafters, at least one. Example:
			// MaxAnchorDistanceHori 2.0 and rafter spacing 0.8 give floor(2.5) = 2, so every
			// second rafter is anchored.
			int maxStepOffset = (int)System.Math.Floor(mountingData.MaxAnchorDistanceHori / extensionDistance);
			
			if (maxStepOffset < 1)
				maxStepOffset = 1;

            // Skips the first rafter when it lies left of the plant and another rafter exists.
            // Positions are rounded so the Contains lookups below match values computed from other
            // lists.
            tempPositions.Add(Math.Round(rafterPositions[( (rafterPositions[0] < currentWorldPositionLeft)
                && (rafterPositions.Count > 1) ) ? 1 : 0]));

			// Example: six rafters with the first inside and step 2 give indices 0, 2 and 4. The
			// last rafter is added separately below, giving 0, 2, 4, 5. The check for i < Count -
			// 1 leaves that last rafter to the final step, and Contains prevents duplicates.
			for (int i = ( rafterPositions[0] < currentWorldPositionLeft ) ? (maxStepOffset + 1) : maxStepOffset; i < rafterPositions.Count
				; i += maxStepOffset)
			{
				if (( i < (rafterPositions.Count - 1) ) && !tempPositions.Contains(Math.Round(rafterPositions[i])))
					tempPositions.Add(Math.Round(rafterPositions[i]));
			}
			
			if (!tempPositions.Contains(Math.Round(rafterPositions[rafterPositions.Count - 1])))
				tempPositions.Add(Math.Round(rafterPositions[rafterPositions.Count - 1]));
			
			// The gap between the middle anchor rafters sets the overhang and the vertical anchor
			// spacing.
			if ((tempPositions.Count > 1) && (roofSolarPlantProps is RoofMountingProfileSystemProperties))
			{
				// Example: with five anchor rafters midIdx is 2 and the gap between the third and
				// fourth is used; with two rafters it is the gap between them.
				int midIdx = tempPositions.Count == 2 ? 0 : (int)System.Math.Floor(tempPositions.Count / 2.0M);

				double tempDistance = tempPositions[midIdx + 1] - tempPositions[midIdx];

                // MaxExtensionHori becomes 15 %, 25 % or 50 % of the gap. Example: a 1.6 gap gives
                // 0.4. MaxAnchorDistanceVert is overwritten too, and AddAnchorsVerticalAndAxes
                // reads it below.
                mountingData.MaxExtensionHori = tempDistance <= 1.0 ? tempDistance * 0.15 : tempDistance <= 2.0 ? 
                    tempDistance * 0.25 : tempDistance * 0.5;

				if (tempDistance > 0)
					mountingData.MaxAnchorDistanceVert = tempDistance;
			}
			
			// Carries the x of the last added axis across cells; the right-edge check below
			// compares against it.
			double tempAxisXpos = 0;

			for (int x = indexXstart; x <= indexXend; ++x)
			{
				double currentLeft = plantProps.GetGridFieldCenter(panelProps, x, indexYstart).x
					- panelProps.Width / 2;
				// One column pitch: the panel width plus the column spacing.
				double currentRight = currentLeft + panelProps.Width + plantProps.DistanceX;
				
				List<double> currentRafterPositions = GetCurrentRafters(currentLeft, currentRight, rafterPositions);
				
				for (int y = indexYstart; y <= indexYend; ++y)
				{
					int addIdx = 0;
                    double bottomPos = plantProps.GetGridFieldCenter(panelProps, x, y).y - panelProps.Height / 2;
				    double topPos = bottomPos + panelProps.Height + plantProps.DistanceY;

					PlantGridField currentField = yAxes[x][y];
                    bool hasModule = plantProps.GridFieldHasModule(x, y);
					bool lowerNeighbour = ( x > 0 ) && plantProps.GridFieldHasModule(x - 1, y);
					bool upperNeighbour = ( plantProps.CountX > x + 1 ) && plantProps.GridFieldHasModule(x + 1, y);
					double tempBottomStart = bottomPos;
					double tempTopEnd = topPos;

					// Starts a column run at its first rafter, or at the second rafter if that one
					// still lies within anchorDistance of the left edge. The post-increment leaves
					// addIdx on the next unused rafter.
					if (( ( x == indexXstart ) || !lowerNeighbour ) && (currentRafterPositions.Count > 1))
					{
						if (currentRafterPositions[1] < (currentLeft + anchorDistance))
							addIdx = 1;
						
						tempAxisXpos = currentRafterPositions[addIdx++];

						// Here the axes are vertical (constant x) and span the row from its bottom
						// edge to the next row's start.
						currentField.AddAxis(new Line3(tempAxisXpos, tempBottomStart, anchorZ, tempAxisXpos, tempTopEnd,
                            anchorZ), !hasModule);
					}

					for (int i = addIdx; i < currentRafterPositions.Count; ++i)
					{
						if (currentRafterPositions[i] >= currentRight)
							break;

						// Only rafters in the anchor set chosen above receive axes inside the
						// column.
						if (tempPositions.Contains(Math.Round(currentRafterPositions[i])))
						{
							addIdx = i;
							tempAxisXpos = currentRafterPositions[addIdx++];

                            currentField.AddAxis(new Line3(tempAxisXpos, tempBottomStart, anchorZ, tempAxisXpos,
                                tempTopEnd, anchorZ), !hasModule);
						}
					}
					
					// At the end of a column run, the last axis must be within anchorDistance of
					// the right edge. Otherwise the next rafter is used; if there is none, the
					// cell is recorded invalid and left virtual, and continue skips its profiles.
					if (( ( x == indexXend ) || !upperNeighbour ) && hasModule && tempAxisXpos < currentRight - anchorDistance)
					{
						if (addIdx >= currentRafterPositions.Count)
						{
							AddInvalidField(x, y);
							currentField.IsVirtual = true;
							continue;
						}
						
						currentField.AddAxis(new Line3(currentRafterPositions[addIdx], tempBottomStart, anchorZ,
                            currentRafterPositions[addIdx], tempTopEnd, anchorZ), !hasModule);
					}

					if (( !(lowerNeighbour && upperNeighbour) ) && hasModule)
					{
						// Axes that lie outside the column are checked with FindInvalidAxis, and
						// the result sets whether the cell counts as holding a module.
						if (!lowerNeighbour && (currentField.Axes.Count > 0) && currentField.Axes[0].p1.x < currentLeft)
							hasModule = !FindInvalidAxis(currentField.Axes[0], x, y, false);
						

						if (!upperNeighbour && (currentField.Axes.Count > 0) && (currentField.LastAxis.p1.x > currentRight))
							hasModule = !FindInvalidAxis(currentField.LastAxis, x, y, false);
						
					}

					currentField.IsVirtual = !(hasModule);
					
					tempProfileAxesH.AddRange(AddHorizontalModuleProfiles(currentField, x, y, anchorZ, bottomPos,
                        topPos));
				}
			}
			
			//creating complete profiles and anchors
			Line3List vertAnchorAxes = MergeAxes(yAxes, true);

            // With top-aligned profiles each merged anchor axis is lengthened at both ends by the
            // minimum overhang plus half the vertical profile width.
            if (mountingData.IsProfileTopAligned)
            {
                foreach (Line3 line in vertAnchorAxes)
                {
                    line.p1.y -= (mountingData.MinExtensionVert + mountingData.ProfileWidthV / 2);
                    line.p2.y += mountingData.MinExtensionVert + mountingData.ProfileWidthV / 2;
                }
            }
			
			AddAnchorsVerticalAndAxes(vertAnchorAxes, lowerAreaBorder, mountingData.MaxAnchorDistanceVert, false);
			tempProfileAxesH = Line3List.MergeLines(tempProfileAxesH, false, true);

            foreach (Line3 line in tempProfileAxesH)
            {
                // Horizontal profiles overhang the outermost cells by MinExtensionHori on each
                // side.
                line.p1.x -= mountingData.MinExtensionHori;
                line.p2.x += mountingData.MinExtensionHori;

                mountingResult.ProfileAxesH.Add(line);
            }

			foreach (Line3 line in mountingResult.ProfileAxesH)
			{
				List<double> anchorPositions = new List<double>();
				
				foreach (Line3 anchorLine in mountingResult.ProfileAxesV)
				{
					// A vertical anchor axis crosses this profile when its x lies within the
					// profile's x span and its y span covers the profile's y.
					if (anchorLine.p1.x >= line.p1.x && anchorLine.p1.x <= line.p2.x && anchorLine.p1.y <= line.p1.y
						&& anchorLine.p2.y >= line.p2.y)
					{
						anchorPositions.Add(anchorLine.p1.x);
					}
				}
				
				SetOverhangInfo(false, anchorPositions, line.p1.x, line.p2.x, mountingData.ProfileWidthH / 2);
			}
        }
        
        protected override void ComputePlantBounds()
        {
            base.ComputePlantBounds();
            
            // in this case the minimum with the border has to be set directly on the start of the first modul
            if (( roofSolarPlantProps is RoofMountingProfileSystemProperties ) && mountingData.IsProfileVerticalBottom &&
                ( (RoofMountingProfileSystemProperties)roofSolarPlantProps ).CrossProfileDirection == MountingDirection.Horizontal) 
            {
                for (int i = 0; i < rafterAxes.Count;++i)
                {
                    if (rafterAxes[i].p1.x > plantBounds.min.x)
                    {
                        plantBounds.Translate(rafterAxes[i].p1.x - plantBounds.min.x, 0);
                        break;
                    }
                }
            }
        }

        protected override void SetOverhangInfo(bool lowerLayer, List<double> anchorPositions, double firstPos,
            double lastPos, double offset)
        {
            if (anchorPositions.Count == 0)
                return;

            // Sorts the caller's list in place so adjacent entries are neighbouring anchors.
            anchorPositions.Sort();
            
            double longestDistance = 0;

            // Largest gap between neighbouring anchors. Example: 0.0, 1.2 and 3.0 give gaps 1.2
            // and 1.8, so 1.8. A single position leaves 0, which changes nothing.
            for (int i = 0; i < anchorPositions.Count - 1; ++i)
            {
                double tempValue = anchorPositions[i];
                double anchorDist = Math.Abs(anchorPositions[i + 1] - tempValue);

                if (anchorDist > longestDistance)
                    longestDistance = anchorDist;
            }
            
            // Each layer keeps the maximum over all profiles passed in since ComputeMountingResult
            // reset it.
            if (lowerLayer)
            {
                if (roofSolarPlantProps.RealAnchorDistanceLower < longestDistance)
                    roofSolarPlantProps.RealAnchorDistanceLower = longestDistance;
            }
            else if (roofSolarPlantProps.RealAnchorDistanceUpper < longestDistance)
                roofSolarPlantProps.RealAnchorDistanceUpper = longestDistance;
        }
    } 
}
#pragma warning restore 1591
