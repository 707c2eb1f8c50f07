/*
 * Extends the flexible module grid with the module counts, file names and stand and profile
 * geometry of the generic flat-roof plant. Compute runs the base grid computation, makes sure
 * there is one GridRow per row distance, and then fills each row through GetAxisCoordForModules.
 * Each row gets axis lines, stand points and two edge lines, which the row element later turns
 * into scene nodes. Plant data come from the parent area's properties; when those are not
 * GenericFlatProperties, most members return "NoName", use the base behaviour or stop early.
 * Copying between grids ends in the source's CopyGridValuesTo.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore.V2D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Visualizer.SceneNodes;
using Torvolio.CyVisu.Public;
using Torvolio.CyPlugIn;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard
{
    [Serializable]
    public class GenericFlatGrid : GridFlex
    {
        internal const double MinFieldScale = 0.90; 
        internal const double MaxFieldScale = 1.10;  

        /// <inheritdoc/>
        public GenericFlatGrid(BaseSolarArea parentArea) : base(parentArea) { }
        /// <inheritdoc/>
        public GenericFlatGrid(BaseSolarArea parentArea, Vector2 fieldSize) : base(parentArea, fieldSize) {
        }

        /// <inheritdoc/>
        public GenericFlatGrid(GenericFlatGrid srcGrid) : base(srcGrid)
        {
        }

        /// <inheritdoc/>
        protected GenericFlatGrid(SerializationInfo info, StreamingContext context) : base(info, context) { }

        /// <inheritdoc/>
        public override object Clone()
        {
            return new GenericFlatGrid(this);
        }

        /// <inheritdoc/>
        public override void CopyValuesTo(Grid destination)
        {
            // The base copy runs first; after that, a null destination throws and copying to
            // itself is a no-op, and the values themselves go through the destination's
            // CopyValuesFrom.
            base.CopyValuesTo(destination);

            if (destination == null)
                throw new BaseArgumentNullException("destination");
            if (destination == this)
                return;
            destination.CopyValuesFrom(this);
        }

        /// <inheritdoc/>
        public override void CopyValuesFrom(Grid source)
        {
            // Same order as CopyValuesTo: base first, then the null and self checks, then the
            // source writes its grid values into this grid with the second argument false.
            base.CopyValuesFrom(source);

            if (source == null)
                throw new BaseArgumentNullException("source");
            // Wenn etwas falsch gelaufen sein sollte
            if (source == this)
                return;

            source.CopyGridValuesTo(this, false);
        }

        /// <inheritdoc/>
        public override void OnDeserialization(object sender) {  
            base.OnDeserialization(sender);
        }

        /// <inheritdoc/>
        public override string PlantTypeName
        {
            get
            {
                // Falls back to "NoName" when the parent area's plant properties are not the
                // generic flat type; ModuleFile and StandFile do the same.
                var SolarAreaProps = parentArea.IPlantProperties;
                GenericFlatProperties props = SolarAreaProps as GenericFlatProperties;
                if (props == null)
                    return "NoName";
                return props.TypeName;
            }
        }
        
        /// <inheritdoc/>
        public override string ModuleFile
        {
            get
            {
                var SolarAreaProps = parentArea.IPlantProperties;
                GenericFlatProperties props = SolarAreaProps as GenericFlatProperties;
                if (props == null)
                    return "NoName";
                return props.ModuleFile;
            }
        }
        /// <inheritdoc/>
        public override int ModuleCntCommon
        {
            get
            {
                try
                {
                    // Counts fields that place a module; any exception during counting is reported
                    // as -1.
                    return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule, GridNodeResultFlags.None);
                }
                catch
                {
                    return -1;
                }
            }
        }
        /// <inheritdoc/>
        public override int ModuleCntAssigned
        {
            get
            {
                try
                {
                    // Same count, limited to fields that are also flagged as assigned, and -1 on
                    // error.
                    return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule | GridFieldResultFlags.Assigned, GridNodeResultFlags.None);
                }
                catch
                {
                    return -1;
                }
            }
        }

        /// <inheritdoc/>
        public override int TraysCnt
        {
            get
            {
                // This plant type reports no trays, so both tray counts are zero.
                return 0;
            }
        }
        /// <inheritdoc/>
        public override int TraysEndCnt
        {
            get
            {
                return 0;
            }
        }
        /// <inheritdoc/>
        public override string StandFile
        {
            get
            {
                var SolarAreaProps = parentArea.IPlantProperties;
                GenericFlatProperties props = SolarAreaProps as GenericFlatProperties;
                if (props == null)
                    return "NoName";
                return props.StandFile;
            }
        }
        /// <inheritdoc/>
        public override string GetProfileFile(eProfileMountingType type)
        {
            // Uses the plant's own profile file when its properties are available, otherwise the
            // base grid's.
            GenericFlatProperties props = parentArea.IPlantProperties as GenericFlatProperties;
            if (props == null)
                return base.GetProfileFile(type);
            return props.GetProfileFile(type);
        }


        /// <inheritdoc/>
        public override void Compute()
        {
            base.Compute();

            // Field array dimensions are columns by rows; an empty grid has nothing to compute.
            int realXLen = fields.GetLength(0);
            int realYLen = fields.GetLength(1);

            if (realXLen == 0 || realYLen == 0)
                return;

            var pParentArea = parentArea;
            if (pParentArea == null)
                return;
            if (pParentArea.Props == null)
                return;
            var SolarAreaProps = pParentArea.IPlantProperties;
            GenericFlatProperties props = SolarAreaProps as GenericFlatProperties;
            if (props == null)
                return;

            // Rows are reallocated only when missing or when the number of row distances changed,
            // and the new rows start empty; otherwise the existing rows are kept and refilled.
            if (this.gridRows == null || this.gridRows.Length != this.rowDistances.Length)
            {
                this.gridRows = new GridRow[this.rowDistances.Length];
                for (int i = 0; i < this.rowDistances.Length; i++)
                {
                    this.gridRows[i] = new GridRow();

                }
            }

            for (int i = 0; i < realYLen; i++)
            {
                this.GetAxisCoordForModules(realXLen, i, props);
            }
        }
    
        /// <summary>
        /// For one row, finds each run of consecutive module fields. Each run gives an axis line at
        /// the row's y (older layout: lowered by half the stand length and widened by delta at both
        /// ends) and edge lines along its lower side and one field height up, less a profile width.
        /// Stands go either at every field edge or at even spacing along each axis line. A row
        /// without any placed module keeps AxisCoords and StandCoords null, and its earlier edge
        /// lines are left as they were.
        /// </summary>
        private void GetAxisCoordForModules(int realXLen, int rowIndex, GenericFlatProperties props)
        {
            

            // Old results are cleared first so that an empty row ends with none.
            var row = gridRows[rowIndex];
            row.AxisCoords = null;
            row.StandCoords = null;

            var ok = false;
            for (int i = 0; i < realXLen && !ok; i++)
            {
                if (fields[i, rowIndex].PlaceModule)
                {
                    ok = true;
                }
            }
            if (!ok)
                return;

            Line3List l_lineList = new Line3List();
            Vector2List l_standList = new Vector2List();
            var bIsPlace = false;
            var fAnfang = 0.0;
            int standDistance = 1;
            // One full field width, used to step from a field's left edge to its right edge.
            var sizeXFull = props.FieldSize.x*1;

            // The older layout extends each axis line by 0.004 at both ends; the newer layout uses
            // no extension.
            var delta = !props.IsNewVersion ? 0.004 : 0;
            
            // One pair of edge lines serves the whole row; with several runs, the row keeps the
            // array as the last run left it.
            Line3[] lines = new Line3[2];
            lines[0] = new Line3();
            lines[1] = new Line3();
            for (int i = 0; i < realXLen; i++)
            {
                if (fields[i, rowIndex].PlaceModule)
                {
                    Vector2 hv_V2d = GetGridFieldPoint(i, rowIndex);
                    // Moves the field point half a field width to the left, to the field's left
                    // edge.
                    hv_V2d.x -= props.FieldSize.x * 0.5;

                    // Zuerst den Anfang prüfen
                    if (!bIsPlace)
                    {
                        // A run starts where the previous field is empty, or at column 0.
                        int index = i - 1;
                        if (index >= 0)
                        {
                             
                            if (!fields[index, rowIndex].PlaceModule)
                            {
                                
                                fAnfang = hv_V2d.x;
                                bIsPlace = true;
                            }
                            lines[0].p1.x = hv_V2d.x;
                            // The lower edge line sits half a field height below the point, the
                            // upper one a field height above that less one profile width; e.g. y
                            // 10, field height 2 and profile width 0.1 give 9 and 10.9.
                            lines[0].p1.y = hv_V2d.y - props.FieldSize.y / 2;
                            lines[1].p1.x = hv_V2d.x;
                            lines[1].p1.y = lines[0].p1.y + props.FieldSize.y - props.ProfileWidthH;
                            
                        }
                        else
                        {
                            bIsPlace = true;
                            fAnfang = hv_V2d.x;
                            lines[0].p1.x = hv_V2d.x;
                            lines[0].p1.y = hv_V2d.y - props.FieldSize.y / 2;
                            lines[1].p1.x = hv_V2d.x;
                            lines[1].p1.y = lines[0].p1.y + props.FieldSize.y - props.ProfileWidthH;
                        }
                    }

                    // dann den Stand am Ende Setzen
                    var bEnde = false;
                    // A run ends where the next field is empty or at the last column.
                    var index1 = i + 1;
                    if (index1 < realXLen)
                    {
                        if (!fields[index1, rowIndex].PlaceModule)
                            bEnde = true;
                    }
                    else
                    {
                        bEnde = true;
                    }
                    // Am Anfang des Blocks
                    if (props.StandOnTheEnds)
                        l_standList.Add(new Vector2(hv_V2d.x, hv_V2d.y));

                    // Stands added just above sit at the left edge of every placed field, not only
                    // at the start of a run; this step moves to the field's right edge.
                    hv_V2d.x += sizeXFull;

                    if (bEnde)
                    {
                        // Am Ende des Blocks
                        if (props.StandOnTheEnds)
                            l_standList.Add(new Vector2(hv_V2d.x, hv_V2d.y));

                        // Axis y is the field point's y, lowered by half the stand length in the
                        // older layout.
                        var mg = hv_V2d.y + (!props.IsNewVersion ? -props.StandLengthY * 0.5 : 0);
                        lines[0].p2.x = hv_V2d.x;
                        lines[0].p2.y = hv_V2d.y - props.FieldSize.y / 2;
                        lines[1].p2.x = hv_V2d.x;
                        lines[1].p2.y = lines[0].p1.y + props.FieldSize.y - props.ProfileWidthH;
                        
                        // The row keeps a reference to the shared edge-line array.
                        row.lines = lines;

                        // The axis line runs from the start of the run to its end, widened by
                        // delta at each end; clearing bIsPlace lets the next placed field open a
                        // new run.
                        l_lineList.Add(new Line3(new Vector3(fAnfang - delta, mg, 0), new Vector3(hv_V2d.x + delta, mg, 0)));
                        bIsPlace = false;
                    }

                }
            }
            // Without stands at the field edges, stands are spaced along each axis line.
            if (!props.StandOnTheEnds)
            {
                foreach (Line3 m_l3 in l_lineList)
                {
                    // Run length without the delta extensions; runs shorter than 0.001 get no
                    // stands.
                    var lenght = m_l3.Length - (props.IsNewVersion ? 0 : 2 * delta);
                    if (lenght < 0.001)
                        continue;
                    // Number of whole spacings that fit into the run; the spacing is the grid cell
                    // width in the newer layout and StandDistance in the older one. Example
                    // (older): a run of 5.0 with StandDistance 1.2 gives count 4, 4.8 used and a
                    // remainder of 0.2.
                    var count = (int)(lenght / (props.IsNewVersion ? this.SizeX : props.StandDistance));
                    var len = (props.IsNewVersion ? this.SizeX : props.StandDistance) * count;

                    var mr = (lenght - len);
                    // Stand y moves up by half the stand length, which in the older layout brings
                    // it back to the field point's y.
                    var mg = m_l3.p1.y + props.StandLengthY * 0.5;

                    standDistance = count;

                    var oX = m_l3.p1.x + delta;
                    // A remainder up to 0.6 is split between both ends in the older layout (0.1
                    // each in the example); a larger remainder adds one more stand, which is
                    // placed at the run end once i exceeds count.
                    if (mr <= 0.6)
                    {
                        oX += props.IsNewVersion ? 0 : mr / 2;
                    }
                    else
                        standDistance += 1;
                    // The loop runs standDistance + 1 times, giving 5 stands in the example; in
                    // the older layout oX also grows by delta on each pass.
                    for (int i = 0; i <= standDistance; i++)
                    {
                        if (i > count)
                        {
                            oX = m_l3.p1.x + lenght;
                        }
                        // Newer layout: the first stand is shifted right by half the profile depth
                        // and the one before last left by half the profile width; these shifts
                        // carry over to later stands, and the last index is skipped.
                        if(props.IsNewVersion){
                            if(i==0){
                                oX+=props.ProfileDepthH/2; 
                            } else if(i==standDistance-1){
                                oX-=props.ProfileWidthH/2; 
                            } else if(i!=standDistance){

                            } else 
                                break;
                        } else{
                            oX += delta;
                        }
                        l_standList.Add(new Vector2(oX, mg));
                        if(props.IsNewVersion){
                            if(props.ModuleDistance>props.ProfileWidthH/2){
                                // When the gap between modules is wider than half a profile width,
                                // a second stand is placed one module width further on.
                                l_standList.Add(new Vector2(l_standList[l_standList.Count-1].x + props.Width, mg));
                            }
                            
                        }
                        oX += props.IsNewVersion ? this.SizeX : props.StandDistance;
                    }
                }
            }
            // Results are copied to arrays; a row without lines or without stands keeps null
            // there, which the row element checks before drawing.
            if (l_lineList.Count > 0)
            {
                row.AxisCoords = new Line3[l_lineList.Count];
                for (int i = 0; i < l_lineList.Count; i++)
                {
                    row.AxisCoords[i] = l_lineList[i];
                }
            }

            if (l_standList.Count > 0)
            {
                row.StandCoords = new Vector2[l_standList.Count];
                for (int i = 0; i < l_standList.Count; i++)
                {
                    row.StandCoords[i] = l_standList[i];
                }
            }
        }
    }
}
