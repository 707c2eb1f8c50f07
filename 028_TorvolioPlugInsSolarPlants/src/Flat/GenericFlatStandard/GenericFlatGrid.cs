/*
 * Computes, for one flat-roof area, the per-row geometry that GenericFlatElement draws. After
 * base.Compute, Compute makes sure there is one GridRow per row distance and runs
 * DoGridRowComputation for each row of fields. That method finds runs of adjacent fields marked
 * PlaceModule and stores in the GridRow one axis line per run, two edge lines and the stand
 * points. The property getters read the parent area's GenericFlatProperties and fall back to
 * "NoName" or the base result for other property types; the module counts return -1 when counting
 * throws.
 */
using System;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyPlugIn;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard
{
    /// <summary>
    /// Defines discrete 2D grid for one area of generic flat type
    /// </summary>
    [Serializable()]
    public class GenericFlatGrid : GridFlex
    {
        internal const double MinFactor = 0.9;

        internal const double MaxFactor = 1.1;

        /// <summary>
        /// Creates instance of GenericFlatGrid.
        /// </summary>
        public GenericFlatGrid(BaseSolarArea parentArea) : base(parentArea)
        {
        }

        /// <summary>
        /// Creates instance of GenericFlatGrid.
        /// </summary>
        public GenericFlatGrid(BaseSolarArea parentArea, Vector2 fieldSize) : base(parentArea, fieldSize)
        {
        }

        /// <summary>
        /// Creates instance of GenericFlatGrid.
        /// </summary>
        public GenericFlatGrid(GenericFlatGrid srcGrid) : base((GridFlex)srcGrid)
        {
        }

        /// <summary>
        /// Deserialization.
        /// </summary>
        protected GenericFlatGrid(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
          : base(info, context)
        {
        }

        #region BaseObject Methods

        /// <summary>
        /// Clone.
        /// </summary>
        public override object Clone()
        {
            return new GenericFlatGrid(this);
        }

        public override void CopyValuesTo(Grid destination)
        {
            // The base copy runs before the null and self checks; a self-copy stops after the base
            // call, otherwise the destination pulls this grid's values through its CopyValuesFrom.
            base.CopyValuesTo(destination);
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (object.ReferenceEquals(destination, this))
            {
                return;
            }
            destination.CopyValuesFrom(this);
        }

        public override void CopyValuesFrom(Grid source)
        {
            // Mirrors CopyValuesTo: base first, then the null and self checks, then the source's
            // two-argument CopyValuesTo with false.
            base.CopyValuesFrom(source);
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            if (object.ReferenceEquals(source, this))
            {
                return;
            }
            source.CopyValuesTo(this, false);
        }

        public override void OnDeserialization(object sender)
        {
            base.OnDeserialization(sender);
        }
        #endregion

        /// <summary>
        /// Plant type name.
        /// </summary>
        public override string PlantTypeName
        {
            get
            {
                // "NoName" is returned when the parent area's plant properties are not
                // GenericFlatProperties; ModuleFile and StandFile use the same fallback.
                GenericFlatProperties p2 = parentArea.IPlantProperties as GenericFlatProperties;
                if (p2 == null)
                {
                    return "NoName";
                }
                return p2.TypeName;
            }
        }

        /// <summary>
        /// Module file path.
        /// </summary>
        public override string ModuleFile
        {
            get
            {
                GenericFlatProperties p2 = parentArea.IPlantProperties as GenericFlatProperties;
                if (p2 == null)
                {
                    return "NoName";
                }
                return p2.ModuleFile;
            }
        }

        /// <summary>
        /// Common number of modules.
        /// </summary>
        public override int ModuleCntCommon
        {
            get
            {
                // Counts fields flagged PlaceModule; any exception becomes -1, so callers must
                // treat a negative count as unknown.
                try
                {
                    return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule, GridNodeResultFlags.None);
                }
                catch
                {
                    return -1;
                }
            }
        }

        /// <summary>
        /// Assigned number of modules.
        /// </summary>
        public override int ModuleCntAssigned
        {
            get
            {
                try
                {
                    // Same as ModuleCntCommon but with Assigned combined into the field flags.
                    return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule | GridFieldResultFlags.Assigned, GridNodeResultFlags.None);
                }
                catch
                {
                    return -1;
                }
            }
        }

        /// <summary>
        /// Return 0 since row has no such information
        /// </summary>
        public override int TraysCnt
        {
            get { return 0; }
        }

        /// <summary>
        /// Return 0 since row has no such information
        /// </summary>
        public override int TraysEndCnt
        {
            get { return 0; }
        }

        /// <summary>
        /// Stand file path.
        /// </summary>
        public override string StandFile
        {
            get
            {
                GenericFlatProperties p2 = parentArea.IPlantProperties as GenericFlatProperties;
                if (p2 == null)
                {
                    return "NoName";
                }
                return p2.StandFile;
            }
        }

        /// <summary>
        /// Get profile file for specified mounting type.
        /// </summary>
        public override string GetProfileFile(eProfileMountingType type)
        {
            GenericFlatProperties p2 = parentArea.IPlantProperties as GenericFlatProperties;
            if (p2 == null)
            {
                // Falls back to the base lookup for other plant property types.
                return base.GetProfileFile(type);
            }
            return p2.GetProfileFile(type);
        }

        /// <summary>
        /// Do grid computation
        /// </summary>
        public override void Compute()
        {
            base.Compute();

            // First array index is the column (X), second the row (Y).
            int fieldCountX = fields.GetLength(0);
            int fieldCountY = fields.GetLength(1);
            if (fieldCountX == 0 || fieldCountY == 0)
            {
                return;
            }
            BaseSolarArea baseSolarArea = parentArea;
            if (baseSolarArea == null)
            {
                return;
            }
            if (baseSolarArea.Props == null)
            {
                return;
            }
            GenericFlatProperties genericFlatProperties= baseSolarArea.IPlantProperties as GenericFlatProperties;
            if (genericFlatProperties == null)
            {
                return;
            }
            // Rows are recreated only when missing or when their number differs from rowDistances;
            // otherwise the existing GridRow objects are reused and their data overwritten.
            if (this.gridRows == null || this.gridRows.Length != this.rowDistances.Length)
            {
                this.gridRows = new GridRow[this.rowDistances.Length];
                for (int i = 0; i < this.rowDistances.Length; i++)
                {
                    this.gridRows[i] = new GridRow();
                }
            }
            // Only rows below fieldCountY are computed; each index must lie within gridRows, whose
            // length matches rowDistances.
            for (int rowIndex = 0; rowIndex < fieldCountY; rowIndex++)
            {
                this.DoGridRowComputation(fieldCountX, rowIndex, genericFlatProperties);
            }
        }

        private void DoGridRowComputation(int fieldCountX, int rowIndex, GenericFlatProperties gridProps)
        {
            // AxisCoords and StandCoords are reset first, so a row without any PlaceModule field
            // ends with both null.
            var gridRow = this.gridRows[rowIndex];
            gridRow.AxisCoords = null;
            gridRow.StandCoords = null;
            bool rowHasModule = false;
            for (int i = 0; i < fieldCountX && !rowHasModule; i++)
            {
                if (this.fields[i, rowIndex].PlaceModule)
                {
                    rowHasModule = true;
                }
            }
            if (!rowHasModule)
            {
                return;
            }
            // collection gathers one axis line per run of adjacent placed fields; vector2List
            // gathers the stand points of the whole row.
            var collection = new Line3List();
            var vector2List = new Vector2List();
            bool runStarted = false;
            double runStartX = 0.0;
            int standCount = 1;
            // standCount is 1 here, so the step equals the full field width.
            double fieldStep = gridProps.FieldSize.x/standCount;
            // The old version extends each axis line by 0.004 at both ends; the new version uses
            // the exact run ends.
            double axisExtension = gridProps.IsNewVersion ? 0.0 : 0.004;
            // One two-element array serves every run of the row, so after the loop EdgeAxisCoords
            // holds the last run's ends.
            Line3[] edgeLines = new Line3[2];
            edgeLines[0] = new Line3();
            edgeLines[1] = new Line3();
            for (int columnIndex = 0; columnIndex < fieldCountX; columnIndex++)
            {
                if (this.fields[columnIndex, rowIndex].PlaceModule)
                {
                    var gridFieldPoint2 = this.GetGridFieldPoint(columnIndex, rowIndex);
                    // Moves the field point half a field width left; after fieldStep is added
                    // below, it is the field's right edge.
                    gridFieldPoint2.x -= gridProps.FieldSize.x * 0.5;
                    if (!runStarted)
                    {
                        var previousColumn = columnIndex - 1;
                        if (previousColumn >= 0)
                        {
                            if (!this.fields[previousColumn, rowIndex].PlaceModule)
                            {
                                runStartX = gridFieldPoint2.x;
                                runStarted = true;
                            }
                            edgeLines[0].p1.x = gridFieldPoint2.x;
                            edgeLines[0].p1.y = gridFieldPoint2.y - gridProps.FieldSize.y / 2;
                            edgeLines[1].p1.x = gridFieldPoint2.x;
                            edgeLines[1].p1.y = edgeLines[0].p1.y + gridProps.FieldSize.y - gridProps.ProfileWidthH;
                        }
                        else
                        {
                            runStarted = true;
                            runStartX = gridFieldPoint2.x;
                            edgeLines[0].p1.x = gridFieldPoint2.x;
                            edgeLines[0].p1.y = gridFieldPoint2.y - gridProps.FieldSize.y / 2d;
                            edgeLines[1].p1.x = gridFieldPoint2.x;
                            edgeLines[1].p1.y = edgeLines[0].p1.y + gridProps.FieldSize.y - gridProps.ProfileWidthH;
                        }
                    }
                    // The run ends at the last column or before a column without a module.
                    bool runEnds = false;
                    var nextColumn = columnIndex + 1;
                    if (nextColumn < fieldCountX)
                    {
                        runEnds = !this.fields[nextColumn, rowIndex].PlaceModule;
                    }
                    else
                    {
                        runEnds = true;
                    }
                    // With StandOnTheEnds, every placed field's left edge gets a stand and the
                    // run's right end one more; e.g. placed columns of width 1.0 from x 0 to 3
                    // give stands at 0, 1, 2 and 3.
                    if (gridProps.StandOnTheEnds)
                    {
                        vector2List.Add(new Vector2(gridFieldPoint2.x, gridFieldPoint2.y));
                    }
                    gridFieldPoint2.x += fieldStep;
                    if (runEnds)
                    {
                        if (gridProps.StandOnTheEnds)
                        {
                            vector2List.Add(new Vector2(gridFieldPoint2.x, gridFieldPoint2.y)); // stand on the ends
                        }
                        // The old version puts the axis half StandLengthY below the field point;
                        // standY below adds that half back, so old-version stands sit at the field
                        // y.
                        double axisY = gridFieldPoint2.y + (!gridProps.IsNewVersion ? (-gridProps.StandLengthY) * 0.5d : 0.0);
                        edgeLines[0].p2.x = gridFieldPoint2.x;
                        edgeLines[0].p2.y = gridFieldPoint2.y - gridProps.FieldSize.y / 2;
                        edgeLines[1].p2.x = gridFieldPoint2.x;
                        edgeLines[1].p2.y = edgeLines[0].p1.y + gridProps.FieldSize.y - gridProps.ProfileWidthH;
                        gridRow.EdgeAxisCoords = edgeLines;
                        collection.Add(new Line3(new Vector3(runStartX - axisExtension, axisY, 0.0), new Vector3(gridFieldPoint2.x + axisExtension, axisY, 0.0)));
                        runStarted = false;
                    }
                }
            }

            if (!gridProps.StandOnTheEnds)
            { 
                foreach (Line3 item in collection)
                {
                    double runLength = item.Length - (!gridProps.IsNewVersion ? 2 * axisExtension : 0.0);
                    if (runLength < 0.001)
                    {
                        continue;
                    }
                    // Without end stands, stands are spread along each run. numerator counts the
                    // whole spacings (StandDistance, or SizeX in the new version) that fit, and
                    // val is the remainder. A remainder up to 0.6 is split between both ends in
                    // the old version; a larger one adds a stand at the run end.
                    int numerator = (int)(runLength / (!gridProps.IsNewVersion ? gridProps.StandDistance : this.SizeX));
                    var spacingsLength = (!gridProps.IsNewVersion ? gridProps.StandDistance : this.SizeX) * numerator;
                     standCount = numerator;
                    var val = runLength - spacingsLength;
                    double standY = item.p1.y + gridProps.StandLengthY * 0.5;
                    var standX = item.p1.x + axisExtension;
                    if (val <= 0.6)
                    {
                        standX += (!gridProps.IsNewVersion) ? (val / 2.0) : 0.0;
                    }
                    else
                    {
                        standCount++;
                    }
                    // Old-version example with runStartX 0: runLength 4.4 and StandDistance 2 give
                    // numerator 2, val 0.4 and standX 0.2, so stands at 0.204, 2.208 and 4.212.
                    for (int j = 0; j <= standCount; j++)
                    {
                        // Past the whole spacings, the extra stand is put at the run's end x.
                        if (j > numerator)
                        {
                            standX = item.p1.x + runLength;
                        }
                        // New version: the first stand moves right by half ProfileDepthH, the one
                        // before last moves left by half ProfileWidthH, and the loop stops at j ==
                        // standCount, giving standCount stands.
                        if (gridProps.IsNewVersion)
                        {
                            if (j == 0) standX += gridProps.ProfileDepthH / 2;
                            else if (j == standCount - 1) standX -= gridProps.ProfileWidthH / 2;
                            else if (j == standCount) break;
                        }
                        else
                        {
                            standX += axisExtension;
                        }
                        vector2List.Add(new Vector2(standX, standY));
                        if (gridProps.IsNewVersion)
                        {
                            // When the module gap exceeds half a profile width, each stand gets a
                            // partner one panel Width further right.
                            if (gridProps.ModuleDistance > gridProps.ProfileWidthH/2.0)
                            {
                                vector2List.Add(new Vector2(vector2List[vector2List.Count-1].x + ((BaseRoofPanelProperties)gridProps).Width, standY));
                            }
                        }
                        standX += gridProps.IsNewVersion ? this.SizeX : gridProps.StandDistance;
                    }
                }
            }
            // Lists are copied to arrays only when non-empty; otherwise the row keeps the null set
            // at the start.
            if (collection.Count > 0)
            {
                gridRow.AxisCoords = new Line3[collection.Count];
                for (int k = 0; k < collection.Count; k++)
                {
                    gridRow.AxisCoords[k] = collection[k];
                }
            }
            if (vector2List.Count > 0)
            {
                gridRow.StandCoords = new Vector2[vector2List.Count];
                for (int l = 0; l < vector2List.Count; l++)
                {
                    gridRow.StandCoords[l] = vector2List[l];
                }
            }
        }
    }
}
