/*
 * Lays out flexible rows of solar modules over a contour as a grid in which each row can have its
 * own gap to the next. RebuildGrid reads the field size and the row elements among the parent
 * area's children, counts the columns and rows that fit, sizes the field and node arrays, and
 * works out rowDistances and the cumulative row start positions in rowPositionsY. The point and
 * polygon queries then place nodes and cells from those positions, not from a uniform pitch. When
 * the parent area's row properties ask for a common distance, that distance is also written back
 * into every counted row element. Copying between grids shares the row arrays and the parent area
 * by reference.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;


namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{
    /// <summary>
    /// <see cref="GridFlex"/> implements a grid for flat plants
    /// </summary>
    [Serializable()]
    public class GridFlex : Grid
    {
        /// <summary>
        /// Gap after each row, indexed by row; its length is dimY + 1 after a rebuild.
        /// </summary>
        protected double[] rowDistances;
        protected GridRow[] gridRows;
        protected bool useCommonRowDistance;
        protected double theCommonRowDistance;
        protected BaseSolarArea parentArea;
        /// <summary>
        /// Start Y of each row relative to offsetY; entry i is the sum of sizeY plus the gap over
        /// all earlier rows.
        /// </summary>
        protected double[] rowPositionsY;
        #region Global data

        internal bool UseCommonRowDistance
        {
            get
            {
                return useCommonRowDistance;
            }
            set
            {
                useCommonRowDistance = value;
            }
        }

        internal double TheCommonRowDistance
        {
            get
            {
                return theCommonRowDistance;
            }
            set
            {
                theCommonRowDistance = value;
            }
        }

        internal GridRow[] GridRows
        {
            get
            {
                return gridRows;
            }
        }

        internal double SizeX
        {
            get
            {
                return sizeX;
            }
        }

        internal double SizeY
        {
            get
            {
                return sizeY;
            }
        }

        internal override Line3List ProfileAxes
        {
            get
            {
                // A fresh empty list on every call, so this grid reports no profile axes through
                // this property.
                return new Line3List();
            }
        }

        #endregion

        #region Construction
        public GridFlex(BaseSolarArea parentArea)
            : base(parentArea.Props)
        {
            this.parentArea = parentArea;
        }

        public GridFlex(BaseSolarArea parentArea, Vector2 fieldSize)
            : base(parentArea.Props)
        {
            this.parentArea = parentArea;

            SetFieldSize(fieldSize.x, fieldSize.y);
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="srcGrid">Teh source grid to be cloned into this instance.
        /// </param>
        public GridFlex(GridFlex srcGrid)
            : base(srcGrid)
        {
        }

        /// <summary>
        /// Constructor for de-serializing.
        /// </summary>
        protected GridFlex(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Every read is inside one try block, so if one key is missing the fields after it
            // keep their defaults and no error is raised.
            try
            {
                this.gridRows = (GridRow[])info.GetValue("gridRows", typeof(GridRow[]));
                this.useCommonRowDistance = (bool)info.GetValue("useCommonRowDistance", typeof(bool));
                this.theCommonRowDistance = (double)info.GetValue("theCommonRowDistance", typeof(double));
            }
            catch
            {
            }
        }
        #endregion

        #region IUserData Members


        public override object Clone()
		{
			return new GridFlex(this);
		}
		
		#endregion

		#region IPersistData Members
		
		public override void CopyValuesTo(Grid destination)
		{
			base.CopyValuesTo(destination);
			
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			
			//Copy values to itself is not allowed!
			if (destination == this)
				return;

            // The actual copy is done by the destination's CopyValuesFrom, which in turn calls the
            // internal CopyValuesTo overload.
            destination.CopyValuesFrom(this);
		}

        public override void CopyValuesFrom(Grid source)
        {
            base.CopyValuesFrom(source);

            if (source == null)
                throw new BaseArgumentNullException("source");

            //Copy values to itself is not allowed!
            if (source == this)
                return;

            // CopyValuesTo shares the arrays and parentArea with this grid rather than copying them.
            source.CopyValuesTo(this, false);
        }

        #endregion

        #region ISerializable Members

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("gridRows", this.gridRows);
            info.AddValue("useCommonRowDistance", this.useCommonRowDistance);
            info.AddValue("theCommonRowDistance", this.theCommonRowDistance);
        }

        #endregion

        #region Local implementation

        public override int StandsCnt
        {
            get
            {
                // For flat-roof properties the count is the stand profiles per row; otherwise it
                // is one stand per stand coordinate. Rows that are null or have no stand
                // coordinates are skipped in both cases, and -1 means there are no rows at all.
                if (GridRows != null && parentArea.Properties.GetTypedObject(typeof(FlatRoofBaseProperties),true) is FlatRoofBaseProperties)
                {
                    return GridRows.Where(a => (a != null) && (a.StandCoords != null)).Sum(a => a.StandProfilesCount);
                }
                else if (GridRows != null)
                {
                    return GridRows.Where(a => (a != null) && (a.StandCoords != null)).Sum(a => a.StandCoords.Length);
                }

                return -1;

            }
        }

        public override DoubleList GetProfileAxisLengths(eProfileMountingType type)
        {
            if (GridRows == null)
            {
                return null;
            }
            try
            {
                DoubleList retVal = new DoubleList();

                // Each axis contributes its length twice in a row, so three axes produce six
                // entries.
                foreach (var row in GridRows)
                {
                    if (row.AxisCoords == null)
                        continue;
                    foreach (Line3 axis in row.AxisCoords)
                    {
                        retVal.Add(axis.Length);
                        retVal.Add(axis.Length);

                    }
                }
                return retVal;

            }
            catch
            {
                return null;
            }

        }
        /// <summary>
        /// Initializes the size of the plant field.
        /// </summary>
        /// <param name="sizeX">Field size (width).</param>
        /// <param name="sizeY">Field size (height).</param>
        internal void SetFieldSize(double sizeX, double sizeY)
        {
            fieldSizeX = sizeX;
            fieldSizeY = sizeY;
        }

        internal override void SetArea(BaseSolarArea area)
        {
            base.SetArea(area);
            parentArea = area;
        }

        /// <summary>
        /// The module rows are laid out for the area's plant properties (field size) again.
        /// </summary>
        internal override void CreateModuleLayoutCache(BaseSolarArea area)
        {
            // The area's current field size is applied and the grid is rebuilt.
            RebuildParent(area);
        }

        internal virtual void RebuildParent(object parent)
        {
            // A parent that is not a BaseSolarArea leaves parentArea null, and Rebuild still runs.
            parentArea = parent as BaseSolarArea;

            if (parentArea != null)
            {
                ISolarAreaPlantProperties props = parentArea.IPlantProperties;

                if (props != null)
                {
                    Vector2 size = props.FieldSize;

                    SetFieldSize(size.x, size.y);
                }
            }

            this.Rebuild();
        }

        internal override void CopyValuesTo(Grid target, bool deep)
        {
            base.CopyValuesTo(target, deep);
            (target as GridFlex).useCommonRowDistance = useCommonRowDistance;
            (target as GridFlex).theCommonRowDistance = theCommonRowDistance;
            (target as GridFlex).rowDistances = rowDistances;
            (target as GridFlex).gridRows = gridRows;
            (target as GridFlex).rowPositionsY = rowPositionsY;
            (target as GridFlex).parentArea = parentArea;
        }

        protected override void RebuildGrid()
        {
            // Cleared first so that an early return leaves the node queries on the base grid's
            // layout.
            rowPositionsY = null;

            if (contour == null)
                throw new BaseInvalidOperationException("Rebuild local contour before creating the grid!");


            // The common-distance flag is only ever switched on here, never off, and the distance
            // comes from the area's row properties.
            if (parentArea.RowProperties != null && parentArea.RowProperties.UseCommonRowDistance)
            {
                useCommonRowDistance = true;
                theCommonRowDistance = parentArea.RowProperties.DistanceToNext;
            }

            ISolarAreaPlantProperties plantProps = parentArea.IPlantProperties;

            // A field size below 1e-6 in either direction stops the rebuild and leaves the old
            // fields and nodes in place.
            if (plantProps.FieldSize.x < 0.000001 || plantProps.FieldSize.y < 0.000001)
                return;

            SetFieldSize(plantProps.FieldSize.x, plantProps.FieldSize.y);

            // When DefaultDirY is set, the X and Y offsets and sizes are swapped, so the grid's
            // columns and rows are the field's Y and X.
            offsetX = parent.DefaultDirY ? gridOffsetY : gridOffsetX;
            offsetY = parent.DefaultDirY ? gridOffsetX : gridOffsetY;

            sizeX = parent.DefaultDirY ? fieldSizeY : fieldSizeX;
            sizeY = parent.DefaultDirY ? fieldSizeX : fieldSizeY;


            BBox2 bbox = contour.GetBBox();

            // Putting the minimum at zero measures the extent from the local origin up to the
            // contour's maximum corner.
            bbox.min.x = 0.0;
            bbox.min.y = 0.0;

            // For example, a width of 10.4 with offset 0 and size 2 gives 5.2, which rounds to 5
            // columns.
            int cntX = Util.RoundToInt((bbox.Width - offsetX) / sizeX);
            int cntY = Util.RoundToInt((bbox.Height - offsetY) / sizeY);

            BaseObjectCollList rowRefList = new BaseObjectCollList();

            foreach (IAECElement element in parentArea.Children)
            {
                SolarModulRowElement rowElement = element as SolarModulRowElement;

                if (rowElement != null)
                {
                    rowRefList.Add(rowElement);
                }
            }

            // When row elements exist, the row count comes from walking their actual gaps instead
            // of dividing the height evenly.
            if (rowRefList.Count > 0)
            {
                cntY = 0;
                double currPos = 0.0;
                double areaLength = bbox.Height - offsetY;

                if (!useCommonRowDistance)
                {
                    // Example: height 10, sizeY 2, gaps 0.5 and 1.0 give positions 2, 2.5 (1 row),
                    // 4.5, 5.5 (2 rows). The loop below then adds 7.5, 9.5 and 11.5, for 5 rows in
                    // total.
                    foreach (var refListItem in rowRefList)
                    {
                        SolarModulRowElement rowElementRef = (SolarModulRowElement)refListItem;

                        currPos += sizeY;

                        if (currPos > areaLength)
                            break;

                        currPos += rowElementRef.RowProps.DistanceToNext;

                        cntY++;


                    }

                    // Extra rows past the listed elements are packed with no gap, and the last one
                    // may run past the area length.
                    while (currPos < areaLength)
                    {
                        currPos += sizeY;

                        cntY++;
                    }
                }
                else
                {
                    // Example: height 10, sizeY 2, common gap 1, two elements give 2, 3 (1 row),
                    // 5, 6 (2 rows). The loop adds 8, 9 and 11, 12, for 4 rows.
                    foreach (var refListItem in rowRefList)
                    {
                        SolarModulRowElement rowElementRef = (SolarModulRowElement)refListItem;

                        currPos += sizeY;

                        if (currPos > areaLength)
                            break;

                        // Side effect: each counted row element's own gap is overwritten with the
                        // common distance.
                        rowElementRef.RowProps.DistanceToNext = theCommonRowDistance;
                        currPos += rowElementRef.RowProps.DistanceToNext;

                        cntY++;
                    }

                    while (currPos < areaLength)
                    {
                        currPos += sizeY;

                        currPos += theCommonRowDistance;

                        cntY++;
                    }
                }
                
            }

            if (cntX > 0 && cntY > 0)
            {
                // The array dimensions can be larger than the counts; cells beyond cntX or cntY
                // are marked ignored below.
                int dimX = Grid.GetMaxLen(cntX);
                int dimY = Grid.GetMaxLen(cntY);

                if (fields == null ||
                    fields.GetLength(0) != dimX ||
                    fields.GetLength(1) != dimY)
                {
                    fields = new GridField[dimX, dimY];
                }
                else
                {
                    // Arrays of the right size are reused and only reset, not reallocated.
                    this.ResetFields();
                }

                if (nodes == null ||
                    nodes.GetLength(0) != dimX + 1 ||
                    nodes.GetLength(1) != dimY + 1)
                {
                    nodes = new GridNode[dimX + 1, dimY + 1];
                }

                if (rowDistances == null || rowDistances.Length != dimY + 1)
                    rowDistances = new double[dimY + 1];

                if (!useCommonRowDistance)
                {    
                    for (int i = 0; i <= dimY; i++)
                    {
                        rowDistances[i] = 0.0;
                    }

                    if (rowRefList.Count > 0) // a custom list has been defined!
                    {
                        foreach (var refListItem in rowRefList)
                        {
                            SolarModulRowElement rowElementRef = (SolarModulRowElement)refListItem;

                            SolarModulRowProperties props = rowElementRef.RowProps;

                            // A RowIndex outside 0 to dimY - 1 is skipped, and its row keeps a gap
                            // of 0.
                            if (props.RowIndex < 0 || props.RowIndex >= dimY)
                                continue;

                            rowDistances[props.RowIndex] = props.DistanceToNext;
                        }
                    }

                    double currPos2 = 0.0;

                    rowPositionsY = new double[dimY + 1];

                    // Example: sizeY 2 and gaps 0.5, 1.0, 0 give start positions 0, 2.5, 5.5, 7.5.
                    for (int i = 0; i <= dimY; i++)
                    {
                        rowPositionsY[i] = currPos2; // save the current row position (Y-coord)!
                        currPos2 += sizeY + rowDistances[i];
                    }

                }
                else
                {
                    for (int i = 0; i <= dimY; i++)
                    {
                        rowDistances[i] = theCommonRowDistance;
                    }
                    
                    double currPos2 = 0.0;

                    rowPositionsY = new double[dimY + 1];

                    for (int i = 0; i <= dimY; i++)
                    {
                        rowPositionsY[i] = currPos2; // save the current row position (Y-coord)!
                        currPos2 += sizeY + rowDistances[i];
                    }
                }

                for (int i = 0; i < dimX; i++)
                {
                    for (int j = 0; j < dimY; j++)
                    {
                        fields[i, j].ModuleIndex = -1;
                        fields[i, j].SystemIndex = new SystemIndex(-1, -1);

                        // Either condition suffices, so cells past the column count or past the
                        // row count are ignored.
                        if (i >= cntX || j >= cntY)
                        {
                            fields[i, j].IgnoreField = true;
                        }
                    }
                }
            }
            else
            {
                // With no columns or no rows the grid has no cells, and the queries that index
                // fields cannot be used.
                fields = null;
                nodes = null;
            }
        }

   

        public override Vector2 GetGridNodePoint(int index0, int index1)
        {
            try
            {
                // Before a rebuild has produced row positions, the base grid's uniform layout is
                // used.
                if (rowDistances == null || rowPositionsY == null)
                    return base.GetGridNodePoint(index0, index1);

                if ((index0 < 0) || (index1 < 0))
                    return new Vector2(0.0, 0.0);

                // One index past the last row position gives the bottom edge of the last row,
                // which is that row's start plus sizeY. Any index further out throws inside the
                // try and yields null.
                if (index1 < rowPositionsY.Length)
                    return new Vector2(offsetX + index0 * sizeX, offsetY + rowPositionsY[index1]);
                else
                    return new Vector2(offsetX + index0 * sizeX, offsetY + rowPositionsY[index1 - 1] + sizeY);
            }
            catch
            {
                return null;
            }
        }

        public override Vector2 GetGridFieldPoint(int index0, int index1)
        {
            if (rowDistances == null)
            // if variable row distances are not defined simply use the base function!
                return base.GetGridFieldPoint(index0, index1);

            int lenX = fields.GetLength(0);

            if (index0 < 0 || index0 > lenX)
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");

            int lenY = fields.GetLength(1);

            if (index1 < 0 || index1 > lenY)
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");

            // The cell centre lies half a module width and half a row height from the cell's start
            // node.
            if (index1 < rowPositionsY.Length)
                return new Vector2(offsetX + index0 * sizeX + 0.5 * sizeX, offsetY + rowPositionsY[index1] + 0.5 * sizeY);
            else
                return new Vector2(offsetX + index0 * sizeX + 0.5 * sizeX, offsetY + rowPositionsY[index1 - 1] + 1.5 * sizeY);
        }

        public override Poly2 GetGridFieldPoly(int index0, int index1)
        {
            int lenX = fields.GetLength(0);

            if (index0 < 0 || index0 > lenX)
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");

            int lenY = fields.GetLength(1);

            if (index1 < 0 || index1 > lenY)
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");

            // The cell is sizeY tall from its row's start, so the gap to the next row is not part
            // of it.
            Poly2 poly = new Poly2(4, true);

            Vector2 node1 = GetGridNodePoint(index0, index1);
            Vector2 node2 = GetGridNodePoint(index0 + 1, index1);

            poly.AddPoint(node1);
            poly.AddPoint(node2);
            poly.AddPoint(new Vector2(node2.x, node2.y + sizeY));
            poly.AddPoint(new Vector2(node1.x, node1.y + sizeY));

            return poly;
        }

        public BBox2 GetGridRowBounds(int index1)
        {
            int lenX = fields.GetLength(0);

            int lenY = fields.GetLength(1);

            if (index1 < 0 || index1 > lenY)
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");
            
            // The box spans the full grid width and one module height, and leaves out the row's
            // gap.
            Vector2 bMin = GetGridNodePoint(0, index1);

            // lenX is the last node column, so the box ends at the right edge of the grid.
            Vector2 bMax = GetGridNodePoint(lenX, index1);

            bMax.y += sizeY;

            return new BBox2(bMin, bMax);
        }
        #endregion

        /// <summary>
        /// The row distances: the stored array itself, not a copy; it is null until RebuildGrid has
        /// built a grid.
        /// </summary>
        internal override double[] GetSpecialValues()
        {
            return rowDistances;
        }

        /// <summary>
        /// The base version always returns a new empty dictionary; subclasses may override it.
        /// </summary>
        internal virtual Dictionary<string, double> GetDialogDistanceList()
        {
            return new Dictionary<string, double>();
        }
    }
}
