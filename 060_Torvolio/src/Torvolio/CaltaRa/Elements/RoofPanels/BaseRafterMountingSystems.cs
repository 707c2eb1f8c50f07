/*
 * Lays out the mounting hardware for a grid of solar modules on a roof: profile rail axes, anchor
 * points on the rafters and module clamp positions, all appended to the plant's mounting result.
 * InitializeContext stores the panel, plant and extended-plant properties and the rafter axes.
 * ComputeMountingResult then records the mounting area and its bounds, puts defaults in place of
 * near-zero distances and computes the plant bounds. The vertical and horizontal layout routines
 * return early until that area is set. Each routine builds per-field profile axes, drops fields it
 * cannot mount by marking them virtual and recording their index, merges the remaining axes and
 * places anchors along them. Any recorded invalid field sets NeedRebuild.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.RoofPanels
{
    //---------------------------------------------------------------------------

    public class BaseRafterMountingSystems
    {

        //---------------------------------------------------------------------------
        #region Types
        //---------------------------------------------------------------------------

        protected enum MountingSystemType
        {
            /// <summary>
            /// The base SystemType property returns only the first seven members;
            /// HorizontalWithCross, VerticalWithCross and Undefined are not produced by any code in
            /// this class.
            /// </summary>
            StandardHorizontalMounted,
            StandardVerticalMounted,
            CrossRailsHorizontalMounted,
            CrossRailsVerticalMounted,
            AnchorsOnlyHorizontal,
            AnchorsOnlyVertical,
            Unknown,
            // the kinds of the solar plants' rafter mounting (028_TorvolioPlugInsSolarPlants/src/RafterMountingSystems.cs)
            HorizontalWithCross,
            VerticalWithCross,
            Undefined,
            // its twin 058_Torvolio/src/Torvolio/PlugIns/SolarPlants/RafterMountingSystems.cs returns and switches on
            // StandardHorizontalMounted and StandardVerticalMounted where it has Horizontal and Vertical
            Horizontal = StandardHorizontalMounted,
            Vertical = StandardVerticalMounted
        }

        //---------------------------------------------------------------------------
        #endregion // Types
        //---------------------------------------------------------------------------

        #region Constructor
        //---------------------------------------------------------------------------
        
        protected BaseRafterMountingSystems()
        {
            
        }

        //---------------------------------------------------------------------------
        #endregion // Constructor
        //---------------------------------------------------------------------------
        //---------------------------------------------------------------------------

        #region Private Properties
        //---------------------------------------------------------------------------

        private bool VerifyData
        {
            // True only when all five context references are set. mountingData and mountingResult
            // are read from the plant properties rather than passed in, so they are checked as
            // well.
            get
            {
                return 
                    panelProps != null && 
                    plantProps != null && 
                    rafterAxes != null && 
                    mountingData != null && 
                    mountingResult != null;
            }
        }

        /// <summary>
        /// Classifies the system from the two bottom-profile flags and from which side profiles
        /// exist. It reads mountingData without a null check, so InitializeContext must have run
        /// first.
        /// </summary>
        protected virtual MountingSystemType SystemType
        {
            get
            {
                var bottomHorizontal = mountingData.IsProfileHorizontalBottom;
                var bottomVertical = mountingData.IsProfileVerticalBottom;
                var sideHorizontal = mountingData.ProfileH != null;
                var sideVertical = mountingData.ProfileV != null;

                // The order of the tests decides ties. With bottom horizontal set and ProfileH
                // null the result is AnchorsOnlyHorizontal, even when ProfileV exists. With
                // ProfileH set and ProfileV null it falls through to StandardHorizontalMounted.
                // With both side profiles set it reaches CrossRailsHorizontalMounted. When both
                // bottom flags are true, every horizontal branch is tried before the vertical
                // ones.
                if (bottomHorizontal && !sideHorizontal)
                    return MountingSystemType.AnchorsOnlyHorizontal;
                else if (bottomVertical && !sideVertical)
                    return MountingSystemType.AnchorsOnlyVertical;
                else if (bottomHorizontal && !sideVertical)
                    return MountingSystemType.StandardHorizontalMounted;
                else if (bottomVertical && !sideHorizontal)
                    return MountingSystemType.StandardVerticalMounted;
                else if (bottomHorizontal && sideHorizontal && sideVertical)
                    return MountingSystemType.CrossRailsHorizontalMounted;
                else if (bottomVertical && sideHorizontal && sideVertical)
                    return MountingSystemType.CrossRailsVerticalMounted;
                else
                    return MountingSystemType.Unknown;
            }
        }

        //---------------------------------------------------------------------------
        #endregion // Private Properties
        //---------------------------------------------------------------------------
        //---------------------------------------------------------------------------

        #region Public Methods
        //---------------------------------------------------------------------------

        public void InitializeContext(
            BaseSolarPanelProperties solarPanelProps,
            BaseSolarPlantProperties solarPlantProps, 
            IExtendedPlantProperties extPlantProps, 
            Line3List localRafterAxes,
            double plantDepthOffset)
        {
            // Only stores the arguments; completeness is checked later by VerifyData when
            // ComputeMountingResult runs.
            panelProps = solarPanelProps;
            plantProps = solarPlantProps;
            this.extPlantProps = extPlantProps;
            rafterAxes = localRafterAxes;
            parentDepthOffset = plantDepthOffset;

            // plantProps is dereferenced here, so a null solarPlantProps throws at this point
            // rather than being caught by VerifyData.
            mountingData = plantProps.MountingData;
            mountingResult = plantProps.MountingResult;
        }

        public virtual void ComputeMountingResult(Poly2 currentMountingArea)
        {
            // On any failed precondition the method returns without touching state, so
            // mountingArea keeps its previous value, which may still be null. In that case both
            // layout routines return early as well.
            if (!VerifyData ||
                currentMountingArea == null || !currentMountingArea.IsValid ||
                rafterAxes.Count == 0)
                return;

            this.mountingArea = currentMountingArea;
            // The area polygon's Tag caches its bounding box. A BBox2 already stored there is
            // reused; otherwise it is computed once and written back onto the polygon for later
            // calls.
            this.areaBounds = currentMountingArea.Tag as BBox2;
            if (this.areaBounds == null)
            {
                this.areaBounds = mountingArea.GetBBox();
                mountingArea.Tag = areaBounds;
            }

            // Values below 1e-05 are replaced with defaults of 1 for the anchor distances and 0.2
            // for the extensions. The new values are written into mountingData itself, so the
            // plant's data keeps them after this call.
            if (this.mountingData.MaxAnchorDistanceHori < 1e-05)
                this.mountingData.MaxAnchorDistanceHori = 1;
            if (this.mountingData.MaxAnchorDistanceVert < 1e-05)
                this.mountingData.MaxAnchorDistanceVert = 1;
            if (this.mountingData.MaxExtensionHori < 1e-05)
                this.mountingData.MaxExtensionHori = 0.2;
            if (this.mountingData.MaxExtensionVert < 1e-05)
                this.mountingData.MaxExtensionVert = 0.2;

            // Runs last, after the area and the defaulted distances are in place.
            ComputePlantBounds();

        }

        /// <summary>
        /// Builds vertical profiles (running along y) for each module, aligned to the rafters that
        /// a module spans. It then merges them across fields and places anchors along each merged
        /// profile at anchorDistance spacing.
        /// </summary>
        public virtual void StandardVerticalMounted(double railDistanceRatio,
            double anchorDistance)
        {
            // Needs ComputeMountingResult to have accepted an area first; until then mountingArea
            // or areaBounds is null.
            if (mountingArea == null || areaBounds == null || rafterAxes.Count == 0)
                return;

            // Anchors sit half a panel depth plus the parent offset below the panel centre, and
            // profiles sit AnchorHeight above that. For example, depth 0.04 and offset 0.1 give
            // zAnchor -0.12, and AnchorHeight 0.05 then gives zProfile -0.07.
            double zAnchor = -0.5 * panelProps.Depth - parentDepthOffset;
            double zProfile = zAnchor + mountingData.AnchorHeight;

            //---------------------------------------------------------------------------
            // Setup plant grid field 2d array
            var allFields = new List<List<PlantGridField>>(plantProps.CountY);
            // The grid is indexed [ix][iy], and every cell gets a field whether or not it holds a
            // module, so later indexing stays rectangular. The capacity arguments only preallocate
            // and do not limit the list sizes.
            for (int ix = 0; ix < plantProps.CountX; ix++)
            {
                var newElmenetX = new List<PlantGridField>(plantProps.CountX);
                for (int iy = 0; iy < plantProps.CountY; iy++)
                    newElmenetX.Add(new PlantGridField(ix, iy));
                allFields.Add(newElmenetX);
            }

            //---------------------------------------------------------------------------
            // Go through each module of the plant
            for (int ix = 0; ix < plantProps.CountX; ix++)
            {
                for (int iy = 0; iy < plantProps.CountY; iy++)
                {
                    // Get A reference to the current field we are working with.
                    var currentField = allFields[ix][iy];
                    
                    // Empty cells keep an empty Axes list, so they contribute nothing when the
                    // axes are merged.
                    if (!plantProps.GridFieldHasModule(ix, iy))
                        continue;

                    //---------------------------------------------------------------------------
                    // Compute positions of the anchors that are needed per module.
                    // Compute positions of the profiles per module.

                    double rafterDistanceMin;

                    // Lower-left corner of the module, derived from the grid field centre and half
                    // the panel size.
                    double yMin = plantProps.GetGridFieldCenter(panelProps, ix, iy).y - panelProps.Height / 2;
                    double xMin = plantProps.GetGridFieldCenter(panelProps, ix, iy).x - panelProps.Width / 2;
 
                    // Searches the rafters from the module's left edge to its right edge plus the
                    // module gap. rafterDistanceMin receives the largest gap between each included
                    // rafter and the rafter before it in rafterAxes.
                    var anchorPositions = GetRafterPositions(
                        xMin, xMin + panelProps.Width + plantProps.DistanceX, mountingData.MaxExtensionHori, out rafterDistanceMin);

                    // Without a rafter distance the ratio never grows; such a field gets no profiles.
                    if (rafterDistanceMin < 1E-05)
                        continue;

                    // Counts how many rafter spacings one module spans. The count grows until
                    // count times spacing divided by width reaches railDistanceRatio. For width
                    // 1.0, spacing 0.4 and ratio 0.7, the ratio goes 0.4 and then 0.8, giving a
                    // count of 2.
                    int countAnchorPerModule = 1;
                    double currentMountingRatio = rafterDistanceMin / panelProps.Width;
                    while (currentMountingRatio < railDistanceRatio)
                    {
                        countAnchorPerModule++;
                        currentMountingRatio = countAnchorPerModule * rafterDistanceMin / panelProps.Width;
                    }

                    // Steps back one spacing when the previous multiple is strictly closer to the
                    // requested ratio. With ratio 0.45 the loop stops at 0.8, but |0.45-0.4|=0.05
                    // is less than 0.35, so the count drops to 1. A ratio below half a spacing can
                    // step the count down to 0.
                    if (Util.Abs((railDistanceRatio) - (currentMountingRatio - rafterDistanceMin / panelProps.Width)) < currentMountingRatio - railDistanceRatio)
                    {
                        currentMountingRatio -= rafterDistanceMin / panelProps.Width;
                        countAnchorPerModule--;
                    }
                    // Overwrites the plant's module gap with half the width left over after the
                    // spanned spacings. For width 1.0, spacing 0.4 and count 2 this gives 0.1.
                    // Later fields in this loop, and every later reader of DistanceX, see the new
                    // value.
                    plantProps.DistanceX = (panelProps.Width - rafterDistanceMin * countAnchorPerModule) / 2.0f;


                    // Half of the module width that MaxAnchorDistanceHori does not cover. With the
                    // default of 1 and a width of 1.0 it is 0, and it is negative when the anchor
                    // distance exceeds the width.
                    double dx = (panelProps.Width - mountingData.MaxAnchorDistanceHori) / 2;
                    // Neighbour flags. The X ones look at ix-1 and ix+1, and the Y ones at iy-1
                    // and iy+1 (named left and right, but lying below and above in y). They decide
                    // whether a profile crosses the gap into the neighbour or stops with an
                    // extension.
                    bool hasLeftNeighbourX = ix > 0 && plantProps.GridFieldHasModule(ix - 1, iy);
                    bool hasRightNeighbourX = plantProps.CountX > ix + 1 && plantProps.GridFieldHasModule(ix + 1, iy);
                    bool hasLeftNeighbourY = plantProps.CountY > 0 && plantProps.GridFieldHasModule(ix, iy - 1);
                    bool hasRightNeighbourY = plantProps.CountY > iy + 1 && plantProps.GridFieldHasModule(ix, iy + 1);

                    double yMax = plantProps.GetGridFieldCenter(panelProps, ix, iy).y + panelProps.Height / 2;

                    // Profiles are only built when more rafters were found than the module spans,
                    // because the last profile indexes anchorPositions[xOffset +
                    // countAnchorPerModule].
                    if (anchorPositions.Count > countAnchorPerModule)
                    {
                        #region Standard module profile

                        // Starts at the first found rafter; xOffset moves to the second one only
                        // under the test below, which also keeps the last-profile index in range.
                        int xOffset = 0;
                        double firstAnchorPos = anchorPositions[xOffset];

                        // Skips a first rafter lying left of the module when spare rafters remain.
                        // For anchors [-0.1, 0.3, 0.7, 1.1], xMin 0 and a count of 2, all three
                        // tests hold, so the first anchor is 0.3 and the last profile lands on
                        // 1.1.
                        if (anchorPositions.Count > 2 && anchorPositions.Count > countAnchorPerModule + 1 && anchorPositions[xOffset] < xMin)
                            firstAnchorPos = anchorPositions[++xOffset];

                        // Re-centres the module box on the first anchor. A non-top-aligned profile
                        // lies exactly on that anchor (xMin + dx), and a top-aligned one lies on
                        // the shifted module edge.
                        xMin = firstAnchorPos - dx;
                        double xMax = xMin + panelProps.Width;
                        double xProfilePos = mountingData.IsProfileTopAligned ? xMin : xMin + dx;

                        // The second profile lies countAnchorPerModule rafters to the right of the
                        // first.
                        double profileLastPos = anchorPositions[xOffset + countAnchorPerModule];

                        // Only a field with no module below is lengthened downward by
                        // MinExtensionVert. yMin is local, so other fields are unaffected.
                        if (!hasLeftNeighbourY)
                        {
                            yMin -= mountingData.MinExtensionVert; 
                        }

                        // The profile runs from yMin to the module top plus either the row gap, so
                        // that it can meet the profile of the module above when axes are merged,
                        // or MinExtensionVert at the top of a column.
                        currentField.Axes.Add(
                            new Line3(xProfilePos, yMin, zProfile,  
                                      xProfilePos,
                                      yMax  + (hasRightNeighbourY ? plantProps.DistanceY : mountingData.MinExtensionVert) , zProfile));

                        // The second profile is always added when profiles are not top aligned.
                        // When they are top aligned it is added only for the last module of a row.
                        if (!mountingData.IsProfileTopAligned || (mountingData.IsProfileTopAligned && !hasRightNeighbourX))
                        {
                            currentField.Axes.Add(
                                new Line3(profileLastPos,
                                          yMin, 
                                          zProfile,
                                          profileLastPos,
                                          yMax  + (hasRightNeighbourY ? plantProps.DistanceY : mountingData.MinExtensionVert),
                                          zProfile));
                        }

                        // Runs only for fields with no module on the left whose first profile
                        // starts left of xMin. Since that profile lies at xMin or xMin + dx, this
                        // needs dx to be negative.
                        if (!hasLeftNeighbourX && currentField.Axes.Count > 0 && currentField.Axes[0].p1.x < xMin)
                        {
                            // The field becomes virtual if its first profile's edges cross a roof
                            // hole, or if any of its profiles does not sit on a found rafter. Both
                            // calls use checkOnly true, so FindInvalidAxis itself records nothing.
                            var firstAxis = currentField.Axes[0];
                            if (FindInvalidAxis(firstAxis, ix, iy, true) ||
                                !CheckVerticalRafterAndAxis(currentField.Axes, ix, iy, anchorPositions))
                            {
                                // Virtual fields are skipped by MergeAxes, so they get neither
                                // profiles nor anchors.
                                currentField.IsVirtual = true;
                            }
                            else if(!hasRightNeighbourX)
                            {
                                // For a single module with no right neighbour, the last profile is
                                // checked against holes only when it lies past the box's right
                                // edge.
                                if(currentField.Axes.Count > 0 && currentField.LastAxis.p1.x > xMax)
                                    FindInvalidAxis(currentField.LastAxis, ix, iy, true);
                            }
                        }

                        #endregion
                    }
                }
            }

            // Merges the axes of all non-virtual fields as vertical lines, then places the anchors
            // and stores the profile axes in the result.
            var allAxisV = MergeAxes(allFields, true);
            AddAnchorsVerticalAndAxes(allAxisV, zAnchor, anchorDistance);
        }

        /// <summary>
        /// Builds horizontal profiles (running along x), two per module row, from the rafters under
        /// each column. Anchors are placed where merged profiles cross rafters. A steps value of -1
        /// asks the method to derive the anchor step and the overhang from MaxAnchorDistanceHori.
        /// </summary>
        protected void StandardHorizontalMounted(double railDistanceRatio,
            double anchorDistance, int steps = -1)
        {
            if (mountingArea == null || areaBounds == null || rafterAxes.Count == 0)
                return;

            double zAnchor = -0.5 * panelProps.Depth - parentDepthOffset;
            double zProfile = zAnchor + mountingData.AnchorHeight;

            //---------------------------------------------------------------------------
            // Setup plant grid field 2d array
            var allFields = new List<List<PlantGridField>>(plantProps.CountY);
            // Records the index range of occupied cells. With no module at all, the minima stay at
            // CountX and CountY, so the field loops below run zero times.
            int minIndexX = plantProps.CountX;
            int minIndexY = plantProps.CountY;
            int maxIndexX = 0;
            int maxIndexY = 0;
            for (int ix = 0; ix < plantProps.CountX; ix++)
            {
                var newElmenetX = new List<PlantGridField>(plantProps.CountX);
                for (int iy = 0; iy < plantProps.CountY; iy++)
                {
                    if(plantProps.GridFieldHasModule(ix, iy))
                    {
                        if(minIndexX > ix) minIndexX = ix;
                        if(minIndexY > iy) minIndexY = iy;
                        if(maxIndexX < ix) maxIndexX = ix;
                        if(maxIndexY < iy) maxIndexY = iy;
                    }
                    newElmenetX.Add(new PlantGridField(ix, iy));
                }
                allFields.Add(newElmenetX);
            }

            // Offset of each profile from its field's lower and upper bound. Height 1.7 and ratio
            // 0.5 give 0.425.
            var railDistance = panelProps.Height * railDistanceRatio / 2;

            // Despite their names, yMin and yMax take the x of grid centres. They bound the rafter
            // search in x, from the left edge of the first occupied column to the right edge of
            // column maxIndexX.
            double yMin = plantProps.GetGridFieldCenter(panelProps, minIndexX, minIndexY).x - panelProps.Width / 2;
            double yMax = plantProps.GetGridFieldCenter(panelProps, maxIndexX, 0).x + panelProps.Width / 2;

            double rafterDistanceMin;
            var rafterPositions = GetRafterPositions(yMin, yMax, mountingData.MaxExtensionHori, out rafterDistanceMin);
            // Derives the step as the number of whole rafter spacings that fit in
            // MaxAnchorDistanceHori, at least 1. A limit of 1.0 with spacing 0.3 gives 3, and with
            // spacing 0.6 it gives 1. The overhang for that span is then written back into
            // mountingData and the rafters are searched again with it.
            if (steps == -1)
            {
                steps = (int)Math.Floor(mountingData.MaxAnchorDistanceHori / rafterDistanceMin);
                if (steps < 1)
                    steps = 1;

                mountingData.MaxExtensionHori = extPlantProps.CalculateOverhang(rafterDistanceMin * steps, false);
                rafterPositions = GetRafterPositions(yMin, yMax, mountingData.MaxExtensionHori, out rafterDistanceMin);
            }

            //---------------------------------------------------------------------------
            // Go through each module of the plant
            for (int ix = minIndexX; ix < plantProps.CountX; ix++)
            {
                var xMin = plantProps.GetGridFieldCenter(panelProps, ix, minIndexY).x - panelProps.Width / 2;
                var xMax = plantProps.GetGridFieldCenter(panelProps, ix, minIndexY).x + panelProps.Width / 2;

                for (int iy = minIndexY; iy < plantProps.CountY; iy++)
                {
                    // Get a reference to the current field we are working with.
                    var currentField = allFields[ix][iy];
                    
                    if (!plantProps.GridFieldHasModule(ix, iy))
                        continue;

                    bool hasLeftNeighbourX = ix > 0 && plantProps.GridFieldHasModule(ix - 1, iy);
                    bool hasRightNeighbourX = plantProps.CountX > ix + 1 && plantProps.GridFieldHasModule(ix + 1, iy);
                    bool hasTopNeighbourY = plantProps.CountY > iy + 1 && plantProps.GridFieldHasModule(ix, iy + 1);

                    //---------------------------------------------------------------------------
                    // Compute positions of the anchors that are needed per module.
                    var currentPos = GetCurrentRafters(xMin, xMax, rafterPositions);
                    
                    // yMinField is the field's lower edge minus half the row gap. With yMinField
                    // 0, height 1.7 and railDistance 0.425, the profiles lie at 0.425 and 1.275;
                    // when top aligned they lie at 0 and 1.7, before the gap is added to the upper
                    // one.
                    double yMinField = plantProps.GetGridFieldCenter(panelProps, ix, iy).y - (panelProps.Height + plantProps.DistanceY) / 2;
                    double yField = mountingData.IsProfileTopAligned ? yMinField : yMinField + railDistance;
                    double yField2 = mountingData.IsProfileTopAligned ? yMinField + panelProps.Height : yMinField + panelProps.Height - railDistance;
                    // These stay 0 when no rafter lies under the column; such a field has already
                    // been made virtual.
                    double firstAxisX = 0;
                    double lastAxisX = 0;

                    //---------------------------------------------------------------------------
                    // Compute positions of the profiles per module.
                    if (currentPos.Count < 1)
                    {
                        AddInvalidField(new[] {ix, iy});
                        currentField.IsVirtual = true;
                    }

                    // For a module with no left neighbour: if the first rafter lies right of the
                    // edge, the field is invalid when that gap exceeds MaxExtensionHori. If the
                    // first rafter lies at or left of the edge and the second is out of overhang
                    // reach, the profile starts at the first rafter. Example: xMin 0, rafters
                    // [-0.2, 0.8] and a limit of 0.5 give a start of -0.2 minus MinExtensionHori.
                    if (!hasLeftNeighbourX && currentPos.Count > 0)
                    {
                        if (currentPos[0] > xMin + 1e-05)
                        {
                            // First rafter offset is bigger than maximum overhang. 
                            if (currentPos[0] - xMin > mountingData.MaxExtensionHori)
                            {
                                AddInvalidField(new[] {ix, iy});
                                currentField.IsVirtual = true;
                            }
                            firstAxisX = xMin - mountingData.MinExtensionHori;
                        }
                        else
                        {
                            if (currentPos.Count > 1 && currentPos[1] - xMin > mountingData.MaxExtensionHori + 1e-05)
                                firstAxisX = currentPos[0] - mountingData.MinExtensionHori;
                            else
                                firstAxisX = xMin - mountingData.MinExtensionHori;
                        }
                    }

                    // For a module with no right neighbour, the profile normally ends
                    // MinExtensionHori past xMax. When the last-but-one rafter is out of reach, it
                    // ends at the last rafter instead and is pushed out to xMax if that still
                    // falls short within the allowed overhang. Example: xMax 1.0, rafters [0.1,
                    // 0.5, 1.3] and a limit of 0.5 give 0.5, which is not over the limit, so the
                    // end is 1.0 plus MinExtensionHori.
                    if (!hasRightNeighbourX && currentPos.Count > 0)
                    {
                        if (currentPos.Count < 2 || xMax - currentPos[currentPos.Count - 2] >
                            mountingData.MaxExtensionHori + 1e-05)
                        {
                            lastAxisX = currentPos[currentPos.Count - 1] + mountingData.MinExtensionHori;
                            if (xMax > lastAxisX)
                            {
                                if (xMax - lastAxisX > mountingData.MaxExtensionHori + 1e-05)
                                {
                                    AddInvalidField(new[] {ix, iy});
                                    currentField.IsVirtual = true;
                                }
                                else
                                    lastAxisX = xMax + mountingData.MinExtensionHori;
                            }
                        }
                        else
                            lastAxisX = xMax + mountingData.MinExtensionHori;
                    }

                    // Where a neighbour exists, the profile starts at the module edge or runs on
                    // across the gap to the next module, so consecutive fields' axes can join end
                    // to end when merged.
                    double firstPosX = hasLeftNeighbourX ? xMin : firstAxisX;
                    double lastPosX = hasRightNeighbourX ? xMax + plantProps.DistanceX: lastAxisX;

                    currentField.Axes.Add(new Line3(firstPosX, yField, zProfile, lastPosX, yField, zProfile));

                    // The upper profile is added unless profiles are top aligned and a module lies
                    // above.
                    if (!mountingData.IsProfileTopAligned || 
                        (mountingData.IsProfileTopAligned && !hasTopNeighbourY))
                    {
                        currentField.Axes.Add(
                            new Line3(firstPosX, yField2 + plantProps.DistanceY, zProfile, lastPosX,
                                      yField2 + plantProps.DistanceY, zProfile));
                    }

                    //---------------------------------------------------------------------------
                    // Check if the current field is still valid
                    if ((!currentField.IsVirtual && !hasLeftNeighbourX) || !hasRightNeighbourX)
                    {
                        foreach (var axis in currentField.Axes)
                        {
                            currentField.IsVirtual |= FindInvalidAxis(axis, ix, iy, false);
                        }
                    }
                }
            }

            // Merges the non-virtual axes as horizontal lines and anchors them with the step and
            // overhang derived above.
            var allAxis = MergeAxes(allFields, false);
            AddAnchorsHorizontalAndAxes(allAxis, zAnchor, steps, mountingData.MaxExtensionHori);
        }

        /// <summary>
        /// For each merged horizontal axis, walks the sorted rafter x positions once. A rafter
        /// before the axis start may give a leading anchor, rafters inside give regular anchors,
        /// and rafters past the end may give a trailing anchor. Line3 is a reference type here, so
        /// moving the axis ends changes the list entry before it is copied into the result.
        /// </summary>
        protected void AddAnchorsHorizontalAndAxes(Line3List allAxis, double zAnchor, int steps, double maxAllowedExtend, bool onlyLowerProfiles = false)
        {
            // Distinct rafter x positions after Round, sorted ascending; only the rafters' p1 is
            // read.
            var currentValidX = new List<double>();
            foreach (var rafter in rafterAxes)
            {
                var posX = rafter.p1.x.Round();
                if (!currentValidX.Contains(posX))
                    currentValidX.Add(posX);
            }
            currentValidX.Sort();

            for (int iAxis = 0; iAxis < allAxis.Count; iAxis++)
            {
                var axis = allAxis[iAxis];
                var anchorPositionsX = new List<double>();
                // Starting at double.MinValue makes the distance test succeed for the first rafter
                // inside the axis, so that rafter gets an anchor unless it is the last rafter
                // overall.
                double lastAnchorPosX = double.MinValue;

                for (int ix = 0; ix < currentValidX.Count; ix++)
                {
                    double posX = currentValidX[ix];

                    // Rafter is left of the profile, add leading anchor
                    if (posX <= axis.p1.x)
                    {
                        if (currentValidX.Count > ix + 1 && currentValidX[ix + 1] > axis.p1.x + maxAllowedExtend)
                        {
                            var newAnchor = new Vector3(posX, axis.p1.y, zAnchor);
                            mountingResult.AnchorPositions.Add(newAnchor);
                            axis.p1.x = posX - mountingData.MinExtensionHori;
                            anchorPositionsX.Add(posX);
                            lastAnchorPosX = posX;
                        }
                    }
                    // Regular anchors
                    else if (posX >= axis.p1.x && posX <= axis.p2.x)
                    {
                        // Check last anchor distance
                        if (steps == 1 || ix < currentValidX.Count - 1 && currentValidX[ix + 1] - lastAnchorPosX - 1e-05 > mountingData.MaxAnchorDistanceHori)
                        {
                            mountingResult.AnchorPositions.Add(new Vector3(posX, axis.p1.y, zAnchor));
                            anchorPositionsX.Add(posX);
                            lastAnchorPosX = posX;
                        }
                    }
                    // Rafter is right of the profile, add trailing anchor
                    else
                    {
                        // If the previous rafter leaves more than the allowed overhang before the
                        // axis end, this rafter gets an anchor and the axis is extended to it plus
                        // MinExtensionHori.
                        if (ix > 0 && currentValidX[ix - 1] < axis.p2.x - maxAllowedExtend)
                        {
                            var newAnchor = new Vector3(posX, axis.p1.y, zAnchor);
                            mountingResult.AnchorPositions.Add(newAnchor);
                            anchorPositionsX.Add(posX);
                            axis.p2.x = posX + mountingData.MinExtensionHori;
                        }
                        // Safety: Special cases where anchors are missing in between axis.p0 and trailing anchor.
                        // Or where trailing anchor is missing, and axis.p0 is too close
                        else if(steps != 1 && (anchorPositionsX.Count == 0 || (ix > 0 && anchorPositionsX.Count < 2 || axis.p2.x - anchorPositionsX[anchorPositionsX.Count - 1] > maxAllowedExtend)))
                        {
                            var newAnchor = new Vector3(currentValidX[ix - 1], axis.p1.y, zAnchor);
                            mountingResult.AnchorPositions.Add(newAnchor);
                            anchorPositionsX.Add(currentValidX[ix - 1]);
                        }
                    }
                }

                // The possibly extended axis is copied into either the lower-profile list or the
                // normal horizontal list.
                if(onlyLowerProfiles)
                    mountingResult.ProfileAxesHLower.Add(new Line3(axis));
                else mountingResult.ProfileAxesH.Add(new Line3(axis));

                // Adds a quarter panel width to the overhang info only for top-aligned bottom
                // horizontal profiles when vertical profiles already exist in the result. The
                // reported range widens each axis end by MinExtensionHori.
                double extra = 0;
                if (mountingData.IsProfileHorizontalBottom && mountingResult.ProfileAxesV.Count != 0 && mountingData.IsProfileTopAligned)
                    extra = panelProps.Width / 4;
                SetOverhangInfo(true, anchorPositionsX, axis.p1.x - mountingData.MinExtensionHori, axis.p2.x + mountingData.MinExtensionHori, extra);

            }
        }

        /// <summary>
        /// Places anchors along each vertical axis, either spreading outward from its midpoint or
        /// spreading evenly between inset ends, and stores the axis in ProfileAxesV.
        /// </summary>
        protected void AddAnchorsVerticalAndAxes(Line3List axisV, double zAnchor, double anchorDistance, bool allowFromCenter = true)
        {
            // maxDist keeps the argument. anchorDistance itself is reassigned in the even-spread
            // branch, and that value is what the next axis's midpoint spreading uses.
            double maxDist = anchorDistance;
            foreach (var axis in axisV)
            {
                var anchorPositionsY = new List<double>();

                // For an axis from 0 to 3.0 with spacing 1.0 and MaxExtensionVert 0.2, the anchors
                // are 1.5 and 0.5, then 0 because 0.5 > 0.2, then 2.5 and 3.0. An axis no longer
                // than the spacing gets anchors at both ends only.
                if (axis.Length > anchorDistance)
                {
                    double curPos = axis.p1.y +  axis.Length/2;
                    anchorPositionsY.Add(curPos);
                    for (double currentAnchorDist = curPos - anchorDistance; currentAnchorDist >= axis.p1.y; currentAnchorDist -= anchorDistance)
                    {
                        anchorPositionsY.Add(currentAnchorDist);
                    }
                    if(Math.Abs(anchorPositionsY[anchorPositionsY.Count - 1] - axis.p1.y) > mountingData.MaxExtensionVert)
                        anchorPositionsY.Add(axis.p1.y);

                    curPos += anchorDistance;
                    for (double currentAnchorDist = curPos; currentAnchorDist <= axis.p2.y; currentAnchorDist += anchorDistance)
                    {
                        anchorPositionsY.Add(currentAnchorDist);
                    }
                    if (Math.Abs(axis.p2.y - anchorPositionsY[anchorPositionsY.Count - 1]) > mountingData.MaxExtensionVert)
                        anchorPositionsY.Add(axis.p2.y);
                }
                else
                {
                    anchorPositionsY.Add(axis.p1.y);
                    anchorPositionsY.Add(axis.p2.y);
                }
                
                anchorPositionsY.Sort();
                // Counts the inner anchors needed with ends inset by the minimum and by the
                // maximum extension. Length 3.0, minimum 0.1, maximum 0.2 and spacing 1.0 give
                // ceil(2.8)-1 = 2 and ceil(2.6)-1 = 2.
                var normalAnchors = (int) Math.Ceiling((axis.Length - (2 * mountingData.MinExtensionVert)) / maxDist) - 1;
                var maxDistanceAnchors = (int) Math.Ceiling((axis.Length - (2 * mountingData.MaxExtensionVert)) / maxDist) - 1;

                // Switches to even spreading when spreading from the centre is not allowed or
                // produced more than maxDistanceAnchors + 2 anchors. The example above has 5 > 4,
                // so it becomes 0.1, 1.0333, 1.9667 and 2.9.
                if (!allowFromCenter || anchorPositionsY.Count > maxDistanceAnchors + 2)
                {
                    anchorPositionsY.Clear();
                    // The larger maximum inset is used only when it saves inner anchors compared
                    // with the minimum inset.
                    double offset = maxDistanceAnchors < normalAnchors
                                ? mountingData.MaxExtensionVert
                                : mountingData.MinExtensionVert;
                    mountingResult.AnchorPositions.Add(new Vector3(axis.p1.x, (axis.p1.y + offset), zAnchor));
                    anchorPositionsY.Add(mountingResult.AnchorPositions[mountingResult.AnchorPositions.Count-1].y);
                    anchorDistance = (axis.Length - 2 * offset) / (maxDistanceAnchors + 1);
                    if (maxDistanceAnchors > 0)
                    {
                        for (int i = 0; i < maxDistanceAnchors; i++)
                        {
                            mountingResult.AnchorPositions.Add(new Vector3(axis.p1.x, axis.p1.y + offset + anchorDistance * (i + 1), zAnchor));
                            anchorPositionsY.Add(mountingResult.AnchorPositions[mountingResult.AnchorPositions.Count-1].y);
                        }
                    }
                    mountingResult.AnchorPositions.Add(new Vector3(axis.p1.x, axis.p2.y - offset, zAnchor));
                    anchorPositionsY.Add(mountingResult.AnchorPositions[mountingResult.AnchorPositions.Count-1].y);
                }
                else
                {
                    // Otherwise the midpoint-spread positions are emitted in ascending y order.
                    for (int i = 0; i < anchorPositionsY.Count; i++)
                        mountingResult.AnchorPositions.Add(new Vector3(axis.p1.x, anchorPositionsY[i], zAnchor));
                }
                mountingResult.ProfileAxesV.Add(new Line3(axis));
                // Unlike the horizontal case, the reported range is the exact axis ends with no
                // offset.
                SetOverhangInfo(true, anchorPositionsY, axis.p1.y, axis.p2.y, 0);
            }
        }

        /// <summary>
        /// Hook called once per anchored axis with its anchor coordinates and end range; the base
        /// class does nothing with it.
        /// </summary>
        protected virtual void SetOverhangInfo(bool lowerLayer, List<double> anchorPositions, double firstPos, double lastPos, double offset)
        {
        }
        
        /// <summary>
        /// Builds the horizontal profiles of one field that sit on top of vertical profiles, raised
        /// by ProfileHeightV. A virtual field gets none.
        /// </summary>
        protected Line3List AddHorizontalModuleProfiles(
            PlantGridField currentField, int indexX, int indexY, double zProfile, double yMin, double yMax)
        {
            var ret = new Line3List();
            if (currentField.IsVirtual)
                return ret;

            bool hasTopNeighbourY = plantProps.CountY > indexY + 1 && plantProps.GridFieldHasModule(indexX, indexY + 1);
            bool hasLeftNeighbourX = indexX > 0 && plantProps.GridFieldHasModule(indexX - 1, indexY);
            bool hasRightNeighbourX = plantProps.CountX > indexX + 1 && plantProps.GridFieldHasModule(indexX + 1, indexY);

            double halfDy = panelProps.Height / 2;
            double zProfile2 = zProfile + mountingData.ProfileHeightV;

            double xMin = plantProps.GetGridFieldCenter(panelProps, indexX, indexY).x - panelProps.Width / 2;
            // At a row start the profile reaches MinExtensionHori past the module edge, or past
            // the first vertical axis plus half its width when that axis lies further left.
            if (!hasLeftNeighbourX && currentField.Axes.Count > 0)
            {
                double min = currentField.Axes[0].p1.x;
                if (min < xMin)
                    xMin = min - mountingData.MinExtensionHori - mountingData.ProfileWidthV / 2;
                else
                    xMin -= mountingData.MinExtensionHori;
            }
            // By default the profile runs across the gap to the next module; at a row end the gap
            // is removed and the same extension rule as on the left applies to the last axis.
            double xMax = plantProps.GetGridFieldCenter(panelProps, indexX, indexY).x + panelProps.Width / 2 + plantProps.DistanceX;

            if (!hasRightNeighbourX && currentField.Axes.Count > 0)
            {
                xMax -= plantProps.DistanceX;
                double max = currentField.LastAxis.p1.x;
                if (max > xMax)
                    xMax = max + mountingData.MinExtensionHori + mountingData.ProfileWidthV / 2;
                else
                    xMax += mountingData.MinExtensionHori;
            }


            // Top-aligned profiles lie at yMin, plus one at the top edge past the gap when no
            // module is above. Otherwise they lie at a quarter and three quarters of the height:
            // height 1.7 gives yMin + 0.425 and yMin + 1.275.
            if (mountingData.IsProfileTopAligned)
            {
                var lowerProfilePosStart = new Vector3(xMin, yMin, zProfile2);
                var lowerProfilePosEnd = new Vector3(xMax, yMin, zProfile2);

                ret.Add(new Line3(lowerProfilePosStart, lowerProfilePosEnd));

                if (!hasTopNeighbourY)
                {
                    lowerProfilePosStart = new Vector3(xMin, yMin + panelProps.Height + plantProps.DistanceY, zProfile2);
                    lowerProfilePosEnd = new Vector3(xMax, yMin + panelProps.Height + plantProps.DistanceY, zProfile2);

                    ret.Add(new Line3(lowerProfilePosStart, lowerProfilePosEnd));
                }
            }
            else
            {
                // Lower
                double lowerYPos = yMin + halfDy / 2;
                double higherYPos = yMin + halfDy / 2 + halfDy;

                var lowerProfilePosStart = new Vector3(xMin, lowerYPos, zProfile2);
                var lowerProfilePosEnd = new Vector3(xMax, lowerYPos, zProfile2);

                ret.Add(new Line3(lowerProfilePosStart, lowerProfilePosEnd));

                lowerProfilePosStart = new Vector3(xMin, higherYPos, zProfile2);
                lowerProfilePosEnd = new Vector3(xMax, higherYPos, zProfile2);

                ret.Add(new Line3(lowerProfilePosStart, lowerProfilePosEnd));
            }

            return ret;
        }

        /// <summary>
        /// Builds the vertical profiles of one field that sit on top of horizontal profiles, raised
        /// by ProfileHeightH. A virtual field gets none.
        /// </summary>
        protected Line3List AddVerticalModuleProfiles(
            PlantGridField currentField, int indexX, int indexY, double zProfile, double yMin, double yMax)
        {
            if (currentField.IsVirtual)
                return new Line3List();

            var x = indexX;
            var y = indexY;
            var ret = new Line3List();

            bool hasTopNeighborY = plantProps.CountY > y + 1 && plantProps.GridFieldHasModule(x, y + 1);
            bool hasLeftNeighborY = y > 0 && plantProps.GridFieldHasModule(x, y - 1);
            bool hasRightNeighborX = plantProps.CountX > x + 1 && plantProps.GridFieldHasModule(x + 1, y);

            // Non-top-aligned profiles lie at a quarter and three quarters of the module width;
            // width 1.0 puts them at 0.25 and 0.75 from the left edge.
            double xMin = plantProps.GetGridFieldCenter(panelProps, x, y).x - panelProps.Width / 2;
            double dx = panelProps.Width/2;
            xMin += dx/2;
            double z = zProfile + mountingData.ProfileHeightH;

            double yStart = yMin;

            // At the bottom of a column the field must have at least one axis. The profile starts
            // MinExtensionVert below the lower of that axis and yMin, plus half a profile width
            // when the axis lies below yMin.
            if (!hasLeftNeighborY)
            {
                double min = Util.Min(currentField.Axes[0].p1.y, yMin);
                yStart = min - mountingData.MinExtensionVert;
                if (yMin > min)
                    yStart -= mountingData.ProfileWidthH / 2;
            }

            double yEnd = yMax;

            if (!hasTopNeighborY)
            {
                // At the top of a column the field's last axis is read in the same way, measured
                // against yMax less the row gap.
                double max = Util.Max(currentField.LastAxis.p1.y, yMax - plantProps.DistanceY);
                yEnd = max + mountingData.MinExtensionVert;
                if(yMax < max)
                    yEnd += mountingData.ProfileWidthH/2;
            }
            if (!mountingData.IsProfileTopAligned)
            {
                var lowerProfilePosStart = new Vector3(xMin, yStart, z);
                var lowerProfilePosEnd = new Vector3(xMin, yEnd, z);

                ret.Add(new Line3(lowerProfilePosStart, lowerProfilePosEnd));

                lowerProfilePosStart = new Vector3(xMin + dx , yStart, z);
                lowerProfilePosEnd = new Vector3(xMin + dx, yEnd, z);

                ret.Add(new Line3(lowerProfilePosStart, lowerProfilePosEnd));
            }
            else
            {
                // Top-aligned profiles lie on the module's left edge, plus one past the right edge
                // and the gap for the last module of a row.
                xMin = plantProps.GetGridFieldCenter(panelProps, x, y).x - panelProps.Width / 2;
                var lowerProfilePosStart = new Vector3(xMin, yStart, z);
                var lowerProfilePosEnd = new Vector3(xMin, yEnd, z);

                ret.Add(new Line3(lowerProfilePosStart, lowerProfilePosEnd));

                if (!hasRightNeighborX)
                {
                    xMin += panelProps.Width + plantProps.DistanceX;
                    lowerProfilePosStart = new Vector3(xMin, yStart, z);
                    lowerProfilePosEnd = new Vector3(xMin, yEnd, z);

                    ret.Add(new Line3(lowerProfilePosStart, lowerProfilePosEnd));
                }
            }

            return ret;
        }

        /// <summary>
        /// Windows the rafters, which are taken as sorted by p1.x, to a range. It drops the
        /// leftmost rafter when the next one is already within maxExtension of firstPosX, and keeps
        /// one rafter past lastPosX. Rafters at 0, 0.5, 1.0, 1.5, 2.0 and 2.5 with a range of 0.6
        /// to 1.9 and an extension of 0.2 give [0.5, 1.0, 1.5, 2.0], with a distance of 0.5.
        /// </summary>
        protected List<double> GetRafterPositions(double firstPosX, double lastPosX, double maxExtension, out double rafterDistance)
        {
            rafterDistance = 0;
            var retValue = new List<double>();
            for (int index = 0; index < rafterAxes.Count; index++)
            {
                if(index < rafterAxes.Count - 1 && rafterAxes[index + 1].p1.x < firstPosX)
                    continue;
                if (index < rafterAxes.Count - 1 && rafterAxes[index + 1].p1.x > firstPosX)
                {
                    if (firstPosX + maxExtension >= rafterAxes[index + 1].p1.x)
                        continue;
                }
                if (index > 0 && rafterAxes[index].p1.x > lastPosX && rafterAxes[index - 1].p1.x >= lastPosX)
                    break;

                // Positions are rounded and deduplicated, while the distance uses the unrounded
                // coordinates.
                var xPos2 = rafterAxes[index].p1.x.Round();
                if(!retValue.Contains(xPos2))
                    retValue.Add(xPos2);

                // rafter distance
                if (index > 0)
                {
                    double dist = rafterAxes[index].p1.x - rafterAxes[index-1].p1.x;
                    if (dist > rafterDistance)
                        rafterDistance = dist;
                }
            }
            retValue.Sort();
            return retValue;
        }

        /// <summary>
        /// Keeps the last position whose successor is not left of xMinField, through the first
        /// position past xMaxField. For [0, 0.5, 1.0, 1.5, 2.0] and a field from 0.6 to 1.4 the
        /// result is [0.5, 1.0, 1.5].
        /// </summary>
        protected List<double> GetCurrentRafters(double xMinField, double xMaxField, List<double> anchorPositions)
        {
            var retValue = new List<double>();

            for (int ix = 0; ix < anchorPositions.Count; ix++)
            {
                var pos = anchorPositions[ix];
                if(ix < anchorPositions.Count - 1 && anchorPositions[ix + 1] < xMinField)
                    continue;

                if(ix > 0 && anchorPositions[ix - 1] > xMaxField)
                    break;

                retValue.Add(pos);
            }
            return retValue;
        }

        /// <summary>
        /// Same windowing as GetCurrentRafters, but on the p1.y of lines taken as sorted by it.
        /// </summary>
        protected Line3List GetFieldPurlinAxes(double yMinField, double yMaxField, Line3List anchorPositions)
        {
            Line3List retValue = new Line3List();
            for (int m = 0; m < anchorPositions.Count; m++)
            {
                if(m < anchorPositions.Count - 1 && anchorPositions[m + 1].p1.y < yMinField)
                    continue;

                if(m > 0 && anchorPositions[m - 1].p1.y > yMaxField)
                    break;

                retValue.Add(anchorPositions[m]);
            }
            return retValue;
        }

        /// <summary>
        /// Windows the rafter axes by p1.y to the span from the bottom of row 0 to the top of the
        /// last row, both measured in column 0.
        /// </summary>
        protected Line3List GetCurrentPurlinAxes()
        {
            double yMinField = plantProps.GetGridFieldCenter(panelProps, 0, 0).y - panelProps.Height / 2;
            double yMaxField = plantProps.GetGridFieldCenter(panelProps, 0, plantProps.CountY - 1).y + panelProps.Height / 2;

            Line3List retValue = new Line3List();
            for (int m = 0; m < rafterAxes.Count; m++)
            {
                if(m < rafterAxes.Count - 1 && rafterAxes[m + 1].p1.y < yMinField)
                    continue;
                if(m > 0 && rafterAxes[m - 1].p1.y > yMaxField)
                    break;

                retValue.Add(rafterAxes[m]);
            }
            return retValue;
        }

        /// <summary>
        /// For each occupied cell, takes each horizontal axis whose y lies in the cell and which
        /// spans the cell's full width. It adds a mid clamp in the gap centre when a module is on
        /// the left, otherwise an end clamp on the left edge. An end clamp also goes on the right
        /// edge for the last column or when no module is on the right.
        /// </summary>
        protected void ComputeModuleClampsHori(double z, Line3List profileAxesH)
        {
            double width = plantProps.GetPlantWidth(panelProps, false);   // whole width
            double height = plantProps.GetPlantHeight(panelProps, false); // whole height
            double dx = panelProps.Width;
            double dy = panelProps.Height;

            for (int ix = 0; ix < plantProps.CountX; ix++)
            {
                // Cells step by module width plus gap from the plant's left edge, shifted by the
                // plant offset. Width 1.0 and gap 0.02 put column 1 at 1.02 past column 0.
                var minX = -0.5f * width + dx * ix + plantProps.DistanceX*ix + plantProps.Offset.x;
                var maxX = -0.5f * width + dx * (ix+1) + plantProps.DistanceX*ix + plantProps.Offset.x;
                for (int iy = 0; iy < plantProps.CountY; iy++)
                {
                    var minY = -0.5f * height + dy * iy + plantProps.DistanceY * iy + plantProps.Offset.y;
                    var maxY = -0.5f * height + dy * (iy + 1) + plantProps.DistanceY * iy + plantProps.Offset.y;

                    foreach (var axis in profileAxesH)
                    {
                        if(axis.p1.y < minY || axis.p1.y > maxY || axis.p1.x > minX || axis.p2.x < maxX)
                            continue;

                        if (!plantProps.GridFieldHasModule(ix, iy))
                            continue;

                        if (ix > 0 && plantProps.GridFieldHasModule(ix - 1, iy))
                            mountingResult.MidClampPositions.Add(new Vector3(minX - 0.5f * plantProps.DistanceX, axis.p1.y, z));
                        else
                            mountingResult.EndClampPositions.Add(new Vector3(minX, axis.p1.y, z, false));

                        if(ix == plantProps.CountX - 1 || !plantProps.GridFieldHasModule(ix + 1, iy))
                            mountingResult.EndClampPositions.Add(new Vector3(maxX, axis.p1.y, z, true));
                    }
                }
            }
        }

        /// <summary>
        /// Places two clamps per horizontal module edge at one fifth and four fifths of the module
        /// width; width 1.0 gives 0.2 and 0.8. Cell positions here do not include the plant offset.
        /// </summary>
        protected void ComputeModuleClampsHoriTop(double z, double midClampWidth)
        {
            double width = plantProps.GetPlantWidth(panelProps, false);   // whole width
            double height = plantProps.GetPlantHeight(panelProps, false); // whole height
            double dx = panelProps.Width;
            double dy = panelProps.Height;

            var dx6 = dx/5;

            for (int ix = 0; ix < plantProps.CountX; ix++)
            {
                var minX = -0.5f * width + dx * ix + plantProps.DistanceX*ix;
                for (int iy = 0; iy < plantProps.CountY; iy++)
                {
                    // The edge line is shifted down by half the clamp width, so mid clamps centre
                    // on it.
                    var minY = -(midClampWidth / 2) + -0.5f * height + dy * iy + plantProps.DistanceY * iy;

                    if (plantProps.GridFieldHasModule(ix, iy))
                    {
                        // A module above another gets mid clamps on the shared edge. Otherwise it
                        // gets end clamps on its bottom edge, moved by EndClampOffset.x.
                        if (plantProps.GridFieldHasModule(ix, iy - 1))
                        {
                            mountingResult.MidClampPositions.Add(new Vector3(minX + dx6, minY, z, Math.PI/2));
                            mountingResult.MidClampPositions.Add(new Vector3(minX + dx6*4, minY, z, Math.PI/2));
                        }
                        else
                        {
                            mountingResult.EndClampPositions.Add(new Vector3(minX + dx6, minY + (midClampWidth / 2) + plantProps.MountingData.EndClampOffset.x, z, Math.PI*-0.5));
                            mountingResult.EndClampPositions.Add(new Vector3(minX + dx6*4, minY + (midClampWidth / 2) + plantProps.MountingData.EndClampOffset.x, z, Math.PI*-0.5));
                        }
                           
                    }
                    else if (plantProps.GridFieldHasModule(ix, iy - 1))
                    {
                        
                        // An empty cell above a module closes that module's top with end clamps.
                        mountingResult.EndClampPositions.Add(new Vector3(minX + dx6, minY, z, Math.PI/2));
                        mountingResult.EndClampPositions.Add(new Vector3(minX + dx6*4, minY, z, Math.PI/2));
                    }
                        
                    // The top row's modules get end clamps half a clamp width above their top
                    // edge.
                    if(iy == plantProps.CountY - 1 && plantProps.GridFieldHasModule(ix, iy))
                    {
                        mountingResult.EndClampPositions.Add(new Vector3(minX + dx6, minY + dy + midClampWidth, z, Math.PI/2));
                        mountingResult.EndClampPositions.Add(new Vector3(minX + dx6*4, minY + dy + midClampWidth, z, Math.PI/2));
                    }
                }
            }
        }

        /// <summary>
        /// Reads the vertical axes already stored in the result, so AddAnchorsVerticalAndAxes must
        /// have filled ProfileAxesV first. Only axes within a cell's x range that span its full
        /// height count.
        /// </summary>
        protected void ComputeModuleClampsVert(double z)
        {
            double width = plantProps.GetPlantWidth(panelProps, false);   // whole width
            double height = plantProps.GetPlantHeight(panelProps, false); // whole height
            double dx = panelProps.Width;
            double dy = panelProps.Height;

            for (int ix = 0; ix < plantProps.CountX; ix++)
            {
                var minX = -0.5f * width + dx * ix + plantProps.DistanceX*ix + plantProps.Offset.x;
                var maxX = -0.5f * width + dx * (ix+1) + plantProps.DistanceX*ix + plantProps.Offset.x;
                for (int iy = 0; iy < plantProps.CountY; iy++)
                {
                    var minY = -0.5f * height + dy * iy + plantProps.DistanceY * iy + plantProps.Offset.y;
                    var maxY = -0.5f * height + dy * (iy + 1) + plantProps.DistanceY * iy + plantProps.Offset.y;

                    foreach (var axis in mountingResult.ProfileAxesV)
                    {
                        if(axis.p1.x < minX || axis.p1.x > maxX || axis.p1.y > minY || axis.p2.y < maxY)
                            continue;

                        if(plantProps.GridFieldHasModule(ix, iy))
                        {
                            // A module above another gets a mid clamp in the centre of the row
                            // gap; otherwise it gets an end clamp on its bottom edge.
                            if(plantProps.GridFieldHasModule(ix, iy - 1))
                                mountingResult.MidClampPositions.Add(new Vector3(axis.p1.x, minY - 0.5f * plantProps.DistanceY, z, Math.PI/2));
                            else
                                mountingResult.EndClampPositions.Add(new Vector3(axis.p1.x, minY, z, -Math.PI/2));
                        }
                            
                        // An end clamp closes the top of each module in the last row or with
                        // nothing above it.
                        if(plantProps.GridFieldHasModule(ix, iy) && (iy == plantProps.CountY - 1 || !plantProps.GridFieldHasModule(ix, iy + 1)))
                            mountingResult.EndClampPositions.Add(new Vector3(axis.p1.x, maxY, z, Math.PI/2));
                    }
                }
            }
            
        }

        /// <summary>
        /// Places two clamps per vertical module edge at one third and two thirds of the module
        /// height. Cells are shifted left by half the clamp width, and the plant offset is not
        /// included.
        /// </summary>
        protected void ComputeModuleClampsVertTop(double z, double midClampWidth)
        {
            double width = plantProps.GetPlantWidth(panelProps, false);   // whole width
            double height = plantProps.GetPlantHeight(panelProps, false); // whole height
            double dx = panelProps.Width;
            double dy = panelProps.Height;

            var dy3 = dy/3;

            for (int ix = 0; ix < plantProps.CountX; ix++)
            {
                var minX = -(midClampWidth / 2) + -0.5f * width + dx * ix + plantProps.DistanceX*ix;
                for (int iy = 0; iy < plantProps.CountY; iy++)
                {
                    var minY = -0.5f * height + dy * iy + plantProps.DistanceY * iy;

                    if (plantProps.GridFieldHasModule(ix, iy))
                    {
                        // A module with a left neighbour gets mid clamps on the shared edge;
                        // otherwise it gets end clamps moved back onto the edge itself.
                        if (plantProps.GridFieldHasModule(ix - 1, iy))
                        {
                            mountingResult.MidClampPositions.Add(new Vector3(minX, minY+dy3, z));
                            mountingResult.MidClampPositions.Add(new Vector3(minX, minY+dy3*2, z));
                        }
                        else
                        {
                            mountingResult.EndClampPositions.Add(new Vector3(minX + (midClampWidth / 2), minY+dy3, z));
                            mountingResult.EndClampPositions.Add(new Vector3(minX + (midClampWidth / 2), minY+dy3*2, z));
                        }
                           
                    }
                    else if (plantProps.GridFieldHasModule(ix - 1, iy))
                    {
                        
                        // An empty cell to the right of a module closes that module's right side
                        // with end clamps.
                        mountingResult.EndClampPositions.Add(new Vector3(minX, minY+dy3, z, Math.PI));
                        mountingResult.EndClampPositions.Add(new Vector3(minX, minY+dy3*2, z, Math.PI));
                    }
                        
                    // The last column's modules get end clamps half a clamp width past their right
                    // edge.
                    if(ix == plantProps.CountX - 1 && plantProps.GridFieldHasModule(ix, iy))
                    {
                        mountingResult.EndClampPositions.Add(new Vector3(minX + dx + midClampWidth, minY+dy3, z, Math.PI));
                        mountingResult.EndClampPositions.Add(new Vector3(minX + dx + midClampWidth, minY+dy3*2, z, Math.PI));
                    }
                }
            }
        }

        /// <summary>
        /// Builds the union of all occupied cells, each widened by half the module gap on every
        /// side. The box object is created once and reused.
        /// </summary>
        protected virtual void ComputePlantBounds()
        {
            // Calculate plant bounds
            if (plantBounds == null)
                plantBounds = new BBox2();
            
            // Reset to inverted extremes, so a grid with no modules leaves min greater than max.
            plantBounds.min.x = double.MaxValue;
            plantBounds.min.y = double.MaxValue;
            plantBounds.max.x = double.MinValue;
            plantBounds.max.y = double.MinValue;
            
            double dx = panelProps.Width;
            double dy = panelProps.Height; 
            double width  = plantProps.GetPlantWidth(panelProps, false);   
            double height = plantProps.GetPlantHeight(panelProps, false); 
            
            for (int ix = 0; ix < plantProps.CountX; ix++)
            {
                for (int iy = 0; iy < plantProps.CountY; iy++)
                {
                    if (plantProps.GridFieldHasModule(ix, iy))
                    {
                        // Column 0 spans from -gap/2 to width plus gap/2, offset by half the plant
                        // width; column ix starts ix times (module width + gap) further right.
                        double minX = dx * (ix + 0) + plantProps.DistanceX * (ix - 0.5) - 0.5 * width;
                        double maxX = dx * (ix + 1) + plantProps.DistanceX * (ix + 0.5) - 0.5 * width;
                        double minY = dy * (iy + 0) + plantProps.DistanceY * (iy - 0.5) - 0.5 * height;
                        double maxY = dy * (iy + 1) + plantProps.DistanceY * (iy + 0.5) - 0.5 * height;

                        if (plantBounds.min.x > minX) plantBounds.min.x = minX;
                        if (plantBounds.min.y > minY) plantBounds.min.y = minY;
                        if (plantBounds.max.x < maxX) plantBounds.max.x = maxX;
                        if (plantBounds.max.y < maxY) plantBounds.max.y = maxY;
                    }
                }
            }
        }

        /// <summary>
        /// Axes on the same x where one contains the other collapse to the longer one. Axes whose ends meet are
        /// joined by extending the existing axis in place.
        /// </summary>
        protected static Line3List MergeProfileAxes(List<List<PlantGridField>> allAxisV)
        {
            // Merge axes together
            var axisList = new Line3List();
            // The first matching existing axis wins, and merged axes are not compared with each
            // other again. So at one x, axes 0..1, 2..3 and 1..2 arrive as 0..2 and 2..3.
            foreach (var horAxes in allAxisV)
            {
                for (int ix = 0; ix < horAxes.Count; ix++)
                {
                    foreach (var axis in horAxes[ix].Axes)
                    {
                        bool merged = false;
                        foreach (var existingAxis in axisList)
                        {
                            // The containment test compares y only and takes p1.y as the lower
                            // end.
                            if (Util.Abs(existingAxis.p1.x - axis.p1.x) < 1e-05)
                            {
                                if ((existingAxis.p1.y >= axis.p1.y && existingAxis.p2.y <= axis.p2.y) ||
                                    (axis.p1.y >= existingAxis.p1.y && axis.p2.y <= existingAxis.p2.y))
                                {
                                    if (axis.p1.y < existingAxis.p1.y)
                                        existingAxis.p1 = new Vector3(axis.p1);
                                    if (axis.p2.y > existingAxis.p2.y)
                                        existingAxis.p2 = new Vector3(axis.p2);
                                    merged = true;
                                    break;
                                }
                            }
                            // The end-to-end joins apply at any x, and only when containment did
                            // not apply to that existing axis. Axes are added by reference, so a
                            // later join also changes the field's own Line3.
                            if (existingAxis.p2.NearEqual(axis.p1))
                            {
                                existingAxis.p2 = new Vector3(axis.p2);
                                merged = true;
                                break;
                            }
                            if (existingAxis.p1.NearEqual(axis.p2))
                            {
                                existingAxis.p1 = new Vector3(axis.p1);
                                merged = true;
                                break;
                            }
                        }
                        if (!merged)
                            axisList.Add(axis);
                    }
                }
            }
            return axisList;
        }

        protected bool FindInvalidPositionsH(
            Line3List rafter, Line3List axes, int xField, int yField, double maxAllowedExtend, bool checkStart = true)
        {
            // Returns true (valid) for no axes. It returns ValidateAxes' result when there are
            // fewer than two rafters, when the first two share x, or when the first rafter's slope
            // is infinite.
            if (axes.Count == 0)
                return true;

            if (rafter.Count > 1)
            {
                if (Util.Abs(rafter[0].p1.x - rafter[1].p1.x) < 1e-05 || Util.Abs(rafter[0].Slope) - double.MaxValue > 1e-05)
                    return ValidateAxes(axes, xField, yField, false);
            }
            else
                return ValidateAxes(axes, xField, yField, false);

            var validPositions = new List<Vector3>();
            var validAxis = new List<Line3>();

            for (int i = 0; i < rafter.Count; i++)
            {
                var r = rafter[i];

                // With checkStart, looks for the first rafter right of the start. If it is within
                // maxAllowedExtend nothing changes; if it is the very first rafter the field is
                // invalid. Otherwise every axis start moves to the previous rafter minus
                // MinExtensionHori, and an anchor candidate is kept on each axis.
                if (checkStart)
                {
                    if (r.p1.x <= axes[0].p1.x)
                        continue;

                    if(r.p1.x - axes[0].p1.x <= maxAllowedExtend)
                        break;

                    if (i == 0)
                    {
                        AddInvalidField(new[] { xField, yField });
                        return false;
                    }

                    foreach (var axis in axes)
                    {
                        axis.p1.x = rafter[i - 1].p1.x - mountingData.MinExtensionHori;
                        validPositions.Add(new Vector3(rafter[i - 1].p1.x, axis.p1.y, rafter[i-1].p1.z));
                    }
                    validAxis.Add(rafter[i-1]);
                    break;
                }

                // Without checkStart the same is done at the end, using the first rafter past the
                // end and moving the ends to it plus MinExtensionHori. At most one adjustment is
                // made.
                if (r.p1.x <= axes[0].p2.x) continue;

                if (i == 0)
                {
                    AddInvalidField(new[] { xField, yField });
                    return false;
                }

                if(axes[0].p2.x - rafter[i-1].p1.x <= maxAllowedExtend)
                    break;

                foreach (var axis in axes)
                {
                    axis.p2.x = rafter[i].p1.x + mountingData.MinExtensionHori;
                    validPositions.Add(new Vector3(rafter[i].p1.x, axis.p1.y, rafter[i].p1.z));
                }
                validAxis.Add(rafter[i]);
                break;
            }

            // The direct cast throws when plantProps is not CyDialogData. A parent that is not a
            // BaseSolarPlant only skips the hole checks.
            var roof = ((CyDialogData)plantProps).Parent as BaseSolarPlant;
            if (roof != null)
            {

                var validPositions2 = new List<Vector3>();

                foreach (var p in validPositions)
                {
                    var pos = new Vector2(p);
                    // A candidate is kept only if some adjusted rafter's y span contains it.
                    // Failing candidates mark the field invalid but do not end the check.
                    bool pValid = validAxis.Count <= 0;
                    foreach (var axis in validAxis)
                    {
                        if (pos.y >= axis.p1.y && pos.y <= axis.p2.y)
                        {
                            pValid = true;
                            break;
                        }
                    }
                    if (!pValid)
                    {
                        AddInvalidField(new[] {xField, yField});
                        continue;
                    }
                    validPositions2.Add(p);
                }

                // Any kept candidate inside a roof hole, or any axis crossing one, records the
                // field and returns false.
                var allHoles = roof.GetHoles2();

                foreach (var p in validPositions2)
                {
                    foreach (var hole in allHoles)
                    {
                        var pos = new Vector2(p);
                        if (hole.IsPointInside(pos, true, true))
                        {
                            AddInvalidField(new[] { xField, yField });
                            return false;
                        }
                    }
                }

                foreach (var axis in axes)
                {
                    foreach (var hole in allHoles)
                    {
                        var line = new Line2(axis);
                        if (hole.IntersectLine(line, true).Count > 0)
                        {
                            AddInvalidField(new[] { xField, yField });
                            return false;
                        }
                    }
                }
            }

            return ValidateAxes(axes, xField, yField, false);
        }

        /// <summary>
        /// Returns true for every input, so callers that return its result report valid here.
        /// </summary>
        private bool ValidateAxes(Line3List validAxis, int xField, int yField, bool checkOnly)
        {
            return true;
        }

        /// <summary>
        /// Each profile must lie within 1e-05 of some rafter x. The first miss records the field
        /// and returns false, and an empty list passes.
        /// </summary>
        protected bool CheckVerticalRafterAndAxis(Line3List profileAxes, int xField, int yField, List<double> rafters)
        {
            foreach (var axis in profileAxes)
            {
                if (!rafters.Any(rafter => Util.Abs(rafter - axis.p1.x) <= 1e-05))
                {
                    AddInvalidField(new[] { xField, yField });
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Returns true when the profile is invalid, the opposite sense to FindInvalidPositionsH.
        /// The profile's two long edges are built half a profile width to either side: an axis is
        /// vertical when its ends differ in y by more than 1e-05, and ProfileWidthV 0.04 shifts it
        /// by ±0.02 in x. Only these two edge lines are tested against the roof holes.
        /// </summary>
        protected bool FindInvalidAxis( 
            Line3 profileAxis, int xField, int yField, bool checkOnly)
        {
            // Generate line for axis, bounding box of the profile is axis width
            var roof = ((CyDialogData)plantProps).Parent as BaseSolarPlant;
            var axisLine = new Line3List();
            var lrLine = new Line3(profileAxis);
            var rlLine = new Line3(profileAxis);
            bool vertical = Util.Abs(profileAxis.p1.y - profileAxis.p2.y) > 1e-05;
            var dx = (vertical ? mountingData.ProfileWidthV : mountingData.ProfileWidthH) / 2;
            lrLine.Translate(vertical ? dx:0, !vertical ? dx:0, 0);
            rlLine.Translate(vertical ? -dx:0, !vertical ? -dx:0, 0);
            axisLine.Add(lrLine);
            axisLine.Add(rlLine);

            if (roof != null)
            {
                var allHoles = roof.GetHoles2();

                foreach (var axis in axisLine)
                {
                    foreach (var hole in allHoles)
                    {
                        var line = new Line2(axis);
                        if (hole.IntersectLine(line, true).Count > 0)
                        {
                            // checkOnly suppresses recording but not the result.
                            if(!checkOnly)
                                AddInvalidField(new[] { xField, yField });
                            return true;
                        }                       
                    }
                }

                return !ValidateAxes(axisLine, xField, yField, checkOnly);
            }

            // With no BaseSolarPlant parent there are no holes to test, so the axis counts as
            // valid.
            return false;
        }

        protected void AddInvalidField(int[] invalidField)
        {
            // Fields are compared by their first two entries, so each field is recorded once.
            // Nothing in this class sets NeedRebuild back to false.
            if (!FindInvalidField(invalidField))
            {
                extPlantProps.InvalidIndizies.Add(invalidField);
                NeedRebuild = true;
            }
        }

        protected bool FindInvalidField(int[] invalidField)
        {
            return extPlantProps.InvalidIndizies.Any(b =>
                                                     b[0] == invalidField[0] && b[1] == invalidField[1]);
        }

        /// <summary>
        /// Gathers the axes of non-virtual fields column by column and lets Line3List.MergeLines
        /// combine them.
        /// </summary>
        protected Line3List MergeAxes(List<List<PlantGridField>> fields, bool vertical)
        {
            var axis = new Line3List();
            foreach (var x in fields)
            {
                foreach (var field in x)
                {
                    if (field.IsVirtual)
                        continue;

                    foreach (var line in field.Axes)
                        axis.Add(line);
                }
            }

            return Line3List.MergeLines(axis, vertical, true);
        }

        protected void SetNearbyFields(PlantGridField currentField, List<List<PlantGridField>> allFields)
        {
            // Links each field to its grid neighbours, using null at the borders; allFields must
            // be the rectangular [x][y] grid.
            currentField.LastFieldX = currentField.X > 0 ? allFields[currentField.X - 1][currentField.Y] : null;
            currentField.NextFieldX = currentField.X < allFields.Count - 1 ? allFields[currentField.X + 1][currentField.Y] : null;
            currentField.LastFieldY = currentField.Y > 0 ? allFields[currentField.X][currentField.Y - 1] : null;
            currentField.NextFieldY = currentField.Y < allFields[currentField.X].Count - 1 ? allFields[currentField.X][currentField.Y + 1] : null;
        }
        
        //---------------------------------------------------------------------------
        #endregion // Public Methods
        //---------------------------------------------------------------------------
        //---------------------------------------------------------------------------

        #region Public Properties
        //---------------------------------------------------------------------------
        
        public bool NeedRebuild
        {
            // Backed by invalidRecur and raised by AddInvalidField.
            get { return invalidRecur; }
            set { invalidRecur = value; }
        }

        //---------------------------------------------------------------------------
        #endregion // Public Properties
        //---------------------------------------------------------------------------

        //---------------------------------------------------------------------------
        // Private Variables
        //---------------------------------------------------------------------------
        private bool invalidRecur = false;
        /// <summary>
        /// Supplies the list of invalid field indices and the overhang calculation.
        /// </summary>
        protected IExtendedPlantProperties extPlantProps;

        /// <summary>
        /// Created lazily by ComputePlantBounds and recomputed in place on each call.
        /// </summary>
        protected Torvolio.CyMath.Geo2D.BBox2 plantBounds;

        protected BaseSolarPanelProperties panelProps;
        protected BaseSolarPlantProperties plantProps;

        /// <summary>
        /// Only p1 of each rafter is read, and the windowing helpers take these as sorted by
        /// coordinate.
        /// </summary>
        protected Torvolio.CyMath.Collections.Line3List rafterAxes;

        /// <summary>
        /// Subtracted from the anchor height, together with half the panel depth.
        /// </summary>
        protected double parentDepthOffset = 0;
        /// <summary>
        /// Taken from the plant properties, so the defaults and overhang written by this class
        /// change the plant's own data.
        /// </summary>
        protected RoofMountingData mountingData;
        /// <summary>
        /// Every method here only appends to its lists; nothing in this class clears them.
        /// </summary>
        protected RoofMountingResult mountingResult;

        protected Torvolio.CyMath.Geo2D.Poly2 mountingArea;
        /// <summary>
        /// The same box is also cached in the mounting area's Tag.
        /// </summary>
        protected Torvolio.CyMath.Geo2D.BBox2 areaBounds;
    }
}
