/*
 * Lays a rectangular grid of fields over a solar area's contour and decides which fields get a
 * module and which grid corners get a mounting tray. Initialize, or Reconstruct inside Rebuild,
 * first brings the parent area's contour into a flat grid-local frame and builds the
 * local-to-world matrices. RebuildGrid then sizes the field and node arrays, and only after both
 * steps can Compute mark fields and nodes. Node and field indices become local 2D points through
 * GetGridNodePoint and its siblings, and matLocal2World maps them back to world space for the
 * routing helpers Test and GetValidGridFieldIndex. System definitions, held loose or in sets, name
 * fields by index and are written back into the fields by UpdateGridFieldSystemIndices.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.PathFinding;
using Torvolio.PrilaZo;


namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{

    /// <summary>
    /// Grid of fields (cells that can take modules) and nodes (their corners) in a local frame
    /// whose origin is pos and whose X axis follows dirX. It also serves as a path grid, where a
    /// field reads 1 when it holds a module, and as mounting info that reports module and tray
    /// counts.
    /// </summary>
    [Serializable]
    public class Grid : ICloneable, ICopyable<Grid>, ISerializable, IPathGrid, IDeserializationCallback, ISolarAreaMountingInfo
    {

        #region Types...

        /// <summary>
        /// Step direction between two field indices along index0, as returned by GetHoriDirection:
        /// Left for a smaller target index, Right for a larger one.
        /// </summary>
        internal enum GridDirHori
        {

            None = 0,
            Left,
            Right,

        }

        /// <summary>
        /// Step direction along index1, as returned by GetVertDirection: Bottom for a smaller
        /// target index, Top for a larger one.
        /// </summary>
        internal enum GridDirVert
        {

            None = 0,
            Top,
            Bottom,

        }

        #endregion

        #region Members...

        /// <summary>
        /// Default long side of a field in metres; it equals the initial value of fieldSizeY.
        /// </summary>
        internal static double DefaultFieldSizeY = 2.861;

        /// <summary>
        /// The default width of a field (its short side, the grid's X step) in metres; trays are
        /// laid in steps of it.
        /// </summary>
        internal static double GridLengthX_M = 1.12;

        #region CumulativeMembers...

        /// <summary>
        /// Area properties the grid is laid over; Initialize and Reconstruct refuse to run without
        /// its contour, and RebuildGrid and Compute read its DefaultDirY. Copies refer to the same
        /// instance.
        /// </summary>
        protected SolarAreaProperties parent;


        /// <summary>
        /// Field cells indexed [index0, index1]. RebuildGrid allocates them padded to a power of
        /// two of at least 64 per dimension, so the array is usually larger than the area; cells
        /// beyond the real count carry IgnoreField.
        /// </summary>
        protected GridField[,] fields;

        /// <summary>
        /// Grid corners, one more than the fields in each dimension, so field (i, j) spans nodes
        /// (i, j) to (i + 1, j + 1).
        /// </summary>
        protected GridNode[,] nodes;


        /// <summary>
        /// World-space origin of the grid. The reference is readonly, so Initialize and
        /// CopyValuesTo overwrite its values in place instead of replacing it.
        /// </summary>
        protected readonly Vector3 pos;

        /// <summary>
        /// World-space direction of the grid's X axis; RebuildLocalContour takes its angle inside
        /// the reference plane as the grid rotation.
        /// </summary>
        protected readonly Vector3 dirX;

        /// <summary>
        /// World-space Y direction, set together with dirX and carried through copies and
        /// serialization.
        /// </summary>
        protected readonly Vector3 dirY;


        protected bool swapEastWest;

        /// <summary>
        /// Maps grid-local coordinates (origin at pos, X along dirX) back to world space;
        /// RebuildLocalContour builds it, and it is null before that.
        /// </summary>
        protected Matrix4 matLocal2World;


        /// <summary>
        /// System definitions that belong to no set; GetSystemDefinition addresses them with a
        /// SystemSetIndex below zero.
        /// </summary>
        protected SystemSet systems;

        /// <summary>
        /// Sets of system definitions, addressed by a SystemSetIndex of zero or more; null entries
        /// are removed after deserialization.
        /// </summary>
        protected readonly SystemSetList systemSets;

        #endregion

        #region ApplicationMembers...

        /// <summary>
        /// Inverse of matLocal2World, which takes world points into the grid-local frame, as in
        /// GetGridFieldIndex.
        /// </summary>
        protected Matrix4 invLocal2World;


        /// <summary>
        /// World-to-plane matrix built from the area's polygon plane in Reconstruct, or from the
        /// plane passed to Initialize.
        /// </summary>
        protected Matrix4 matInvRefPlane;

        #region AreaMembers...

        // Contour...
        protected Poly2Ex contour;


        /// <summary>
        /// Offset of the first node from the local origin along local X. It takes gridOffsetY
        /// instead of gridOffsetX when DefaultDirY is set, because the grid axes are swapped then.
        /// </summary>
        protected double offsetX;

        /// <summary>
        /// Offset of the first node along local Y, swapped with the X offset in the same way.
        /// </summary>
        protected double offsetY;

        /// <summary>
        /// Step between nodes along local X: fieldSizeX normally, fieldSizeY when DefaultDirY is
        /// set.
        /// </summary>
        protected double sizeX;

        /// <summary>
        /// Step between nodes along local Y, the other of the two field sizes.
        /// </summary>
        protected double sizeY;


        /// <summary>
        /// Profile axes set from outside; copies refer to the same list instance.
        /// </summary>
        protected Line3List profileAxes;

        #endregion

        #region FieldMembers...

        // Field
        protected double gridOffsetX;

        /// <summary>
        /// Unswapped field offsets; Reconstruct and RebuildGrid map them to offsetX and offsetY
        /// depending on DefaultDirY.
        /// </summary>
        protected double gridOffsetY;

        /// <summary>
        /// Unswapped short side of a field in metres, matching GridLengthX_M.
        /// </summary>
        protected double fieldSizeX = 1.12;

        /// <summary>
        /// Unswapped long side of a field in metres, matching DefaultFieldSizeY.
        /// </summary>
        protected double fieldSizeY = 2.861;

        #endregion

        #endregion

        #endregion

        #region Constructors...

        /// <summary>
        /// Creates an empty grid for the given area, with no fields or nodes, its origin at zero
        /// and its axes along world X and Y. Initialize or Rebuild has to run before Compute can
        /// place anything.
        /// </summary>
        public Grid(SolarAreaProperties parentProps)
        {

            this.parent = parentProps;


            systems = new SystemSet();

            systemSets = new SystemSetList();


            pos = new Vector3();

            dirX = new Vector3(Vector3.unitX);

            dirY = new Vector3(Vector3.unitY);


            this.swapEastWest = false;

        }

        /// <summary>
        /// Builds a copy in several steps. Fields and nodes are assigned element by element into
        /// new arrays of the source's full padded size. The system lists are copied with Copy, and
        /// the vectors are created as new instances. CopyValuesTo(this, true) then takes over the
        /// parent, matrices, contour, offsets and sizes.
        /// </summary>
        public Grid(Grid srcGrid)
        {

            if (srcGrid == null)
                throw new BaseArgumentNullException("srcGrid");


            int lenX = srcGrid.FieldCountX;

            int lenY = srcGrid.FieldCountY;

            // A source without fields leaves fields null here, which FieldCountX reads as zero.
            if (lenX > 0 && lenY > 0)
            {

                fields = new GridField[lenX, lenY];

                for (int i = 0; i < lenX; ++i)
                {

                    for (int j = 0; j < lenY; ++j)
                    {
                        fields[i, j] = srcGrid.fields[i, j];
                    }
                }

            }


            // Node lengths are read separately because they are one larger than the field lengths.
            lenX = srcGrid.NodeCountX;
            lenY = srcGrid.NodeCountY;

            if (lenX > 0 && lenY > 0)
            {

                nodes = new GridNode[lenX, lenY];

                for (int i = 0; i < lenX; ++i)
                {

                    for (int j = 0; j < lenY; ++j)
                    {
                        nodes[i, j] = srcGrid.nodes[i, j];
                    }
                }

            }


            systems = (SystemSet)srcGrid.systems.Copy();

            systemSets = (SystemSetList)srcGrid.systemSets.Copy();


            pos = new Vector3(srcGrid.pos);

            dirX = new Vector3(srcGrid.dirX);

            dirY = new Vector3(srcGrid.dirY);

            // Shares the same list instance as the source.
            profileAxes = srcGrid.profileAxes;


            // Passing true skips the arrays and vectors already copied above, so only the
            // remaining values are taken over.
            srcGrid.CopyValuesTo(this, true);

        }

        /// <summary>
        /// Restores the values written by GetObjectData. The parent stays null, so SetParent has to
        /// come before Reconstruct, which throws without a parent; Reconstruct rebuilds the
        /// matrices, contour, offsets and sizes.
        /// </summary>
        protected Grid(SerializationInfo info, StreamingContext context)
        {

            // A zero length in either dimension means the grid had no fields; fields and nodes
            // then stay null.
            int len0 = info.GetInt32("len0");

            int len1 = info.GetInt32("len1");

            if (len0 > 0 && len1 > 0)
            {

                fields = new GridField[len0, len1];

                for (int i = 0; i < len0; ++i)
                {
                    for (int j = 0; j < len1; ++j)
                    {
                        // Each field is read under the key "i,j" that GetObjectData wrote, for
                        // example "3,7" for field [3, 7].
                        fields[i, j] = (GridField)info.GetValue($"{ i },{ j }", typeof(GridField));
                    }
                }

                // Nodes are not stored. They are recreated one larger per dimension with default
                // values, the same size rule RebuildGrid keeps, and Compute fills them.
                nodes = new GridNode[len0 + 1, len1 + 1];

            }


            systems = (SystemSet)info.GetValue("systems", typeof(SystemSet));

            systemSets = (SystemSetList)info.GetValue("systemSets", typeof(SystemSetList));


            pos = (Vector3)info.GetValue("pos", typeof(Vector3));

            dirX = (Vector3)info.GetValue("dirX", typeof(Vector3));

            dirY = (Vector3)info.GetValue("dirY", typeof(Vector3));


            swapEastWest = info.GetBoolean("swapEastWest");

            gridOffsetX = info.GetDouble("gridOffsetX");

        }

        #endregion

        #region Methods...

        #region ICloneable Member...

        /// <summary>
        /// Returns a new grid built by the copy constructor.
        /// </summary>
        public virtual object Clone()
        {
            return new Grid(this);
        }

        #endregion ICloneable Member

        #region ICopyable<Grid> Member...

        /// <summary>
        /// Routes through the destination's CopyValuesFrom, so both directions end in
        /// CopyValuesTo(destination, false). Copying onto itself does nothing.
        /// </summary>
        public virtual void CopyValuesTo(Grid destination)
        {

            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;


            destination.CopyValuesFrom(this);

        }

        /// <summary>
        /// Copies the full state of source into this grid. Field and node data are copied only for
        /// the index range both grids have.
        /// </summary>
        public virtual void CopyValuesFrom(Grid source)
        {

            if (source == null)
                throw new BaseArgumentNullException("source");

            if (source == this)
                return;


            source.CopyValuesTo(this, false);

        }

        #endregion ICopyable<Grid> Member

        #region ISerializable Member...

        /// <summary>
        /// Writes the field array lengths, each field under the key "i,j", the system lists, the
        /// vectors and a few settings. Nodes, matrices and the local contour are not written; they
        /// are derived again after reading.
        /// </summary>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {

            // A grid without fields is stored with both lengths zero, which the deserialization
            // constructor reads as having no fields.
            int len0 = fields != null ? fields.GetLength(0) : 0;

            int len1 = fields != null ? fields.GetLength(1) : 0;

            info.AddValue("len0", len0);
            info.AddValue("len1", len1);

            if (fields != null)
            {
                for (int i = 0; i < len0; ++i)
                {
                    for (int j = 0; j < len1; ++j)
                    {
                        info.AddValue($"{ i },{ j }", fields[i, j]);
                    }
                }
            }


            info.AddValue("systems", systems);
            info.AddValue("systemSets", systemSets);


            info.AddValue("pos", pos);

            info.AddValue("dirX", dirX);

            info.AddValue("dirY", dirY);


            info.AddValue("swapEastWest", swapEastWest);

            info.AddValue("gridOffsetX", gridOffsetX);

        }

        #endregion ISerializable Member

        #region IDeserializationCallback Member...

        /// <summary>
        /// Runs once the whole object graph has been read, so the set list is complete before its
        /// null entries are dropped.
        /// </summary>
        public virtual void OnDeserialization(object sender)
        {

            ReleaseEmptySystemSets();

        }

        #endregion IDeserializationCallback Member

        #region IPathGrid Member...

        /// <summary>
        /// Highest field index per dimension for the path finder. It follows the allocated length
        /// including the ignored padding, so a 64 by 64 array gives 63 for both dimensions. Any
        /// dimension other than 0 or 1 throws.
        /// </summary>
        public int GetUpperBound(int dimension)
        {

            if (dimension == 0)
                return FieldCountX - 1;

            else if (dimension == 1)
                return FieldCountY - 1;


            throw new BaseArgumentOutOfRangeException("dimension");

        }

        /// <summary>
        /// Path-grid value of a field: 1 where a module is placed, 0 otherwise. It throws when
        /// fields is null or the index lies outside the array.
        /// </summary>
        public byte this[int index0, int index1]
        {
            get
            {

                if (fields[index0, index1].PlaceModule)
                    return 1;

                else
                    return 0;

            }
        }

        #endregion IPathGrid Member

        #region ISolarAreaMountingInfo Member...

        /// <summary>
        /// The grid itself, typed as its mounting-info interface.
        /// </summary>
        internal ISolarAreaMountingInfo IMountingInfo
        {
            get
            {
                return this;

            }
        }

        public virtual string PlantTypeName
        {
            get
            {
                return Resources.Strings.strModule0;

            }
        }

        public virtual string ModuleFile
        {
            get
            {
                return "NoName";
            }
        }

        /// <summary>
        /// Each field with a module counts as two modules, so 15 such fields give 30. Any exception
        /// while counting yields -1.
        /// </summary>
        public virtual int ModuleCntCommon
        {
            get
            {

                try
                {
                    return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule, GridNodeResultFlags.None) * 2;

                }
                catch
                {
                }

                return -1;
            }
        }

        /// <summary>
        /// Like ModuleCntCommon, but counts only fields whose system index names a definition (a
        /// SystemDefinitionIndex of zero or more), again as two modules per field.
        /// </summary>
        public virtual int ModuleCntAssigned
        {

            get
            {

                try
                {
                    return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule | GridFieldResultFlags.Assigned, GridNodeResultFlags.None) * 2;

                }
                catch
                {
                }

                return -1;
            }
        }

        /// <summary>
        /// Number of nodes carrying a regular tray; TraysEndCnt counts end trays separately.
        /// </summary>
        public virtual int TraysCnt
        {
            get
            {

                try
                {
                    return GetNumberOfResultingItems(GridFieldResultFlags.None, GridNodeResultFlags.PlaceTray);

                }
                catch
                {
                }

                return -1;
            }
        }

        /// <summary>
        /// Start and end trays together; a node that carries both adds two.
        /// </summary>
        public virtual int TraysEndCnt
        {
            get
            {

                try
                {
                    return GetNumberOfResultingItems(GridFieldResultFlags.None, GridNodeResultFlags.PlaceEndTrayAtStart | GridNodeResultFlags.PlaceEndTrayAtEnd);

                }
                catch
                {
                }

                return -1;
            }
        }

        public virtual string StandFile
        {
            get
            {
                return "NoName";
            }
        }

        public virtual int StandsCnt
        {
            get
            {
                return -1;
            }
        }

        public virtual int StandsEndCnt
        {
            get
            {
                return -1;
            }
        }

        public virtual string GetProfileFile(eProfileMountingType type)
        {
            return "NoName";
        }

        /// <summary>
        /// Returns an empty list, since a plain grid keeps no profile axis lengths.
        /// </summary>
        public virtual DoubleList GetProfileAxisLengths(eProfileMountingType type)
        {
            return new DoubleList();
        }

        #endregion ISolarAreaMountingInfo Member

        /// <summary>
        /// The field array itself, not a copy, so writes through it change the grid. Its lengths
        /// include the ignored padding.
        /// </summary>
        internal GridField[,] Fields
        {
            get
            {
                return fields;
            }
        }

        /// <summary>
        /// The node array itself, one larger than Fields in each dimension.
        /// </summary>
        internal GridNode[,] Nodes
        {
            get
            {
                return nodes;
            }
        }

        /// <summary>
        /// Allocated field length along index0, including the padding cells that carry IgnoreField;
        /// 0 when the grid has no fields.
        /// </summary>
        internal int FieldCountX
        {
            get
            {

                if (fields == null)
                    return 0;


                return fields.GetLength(0);

            }
        }

        /// <summary>
        /// Allocated field length along index1, with the same padding and zero rules as
        /// FieldCountX.
        /// </summary>
        internal int FieldCountY
        {
            get
            {

                if (fields == null)
                    return 0;


                return fields.GetLength(1);

            }
        }

        /// <summary>
        /// Allocated node length along index0, which is FieldCountX + 1 once RebuildGrid has run.
        /// </summary>
        internal int NodeCountX
        {
            get
            {

                if (nodes == null)
                    return 0;


                return nodes.GetLength(0);

            }
        }

        internal int NodeCountY
        {
            get
            {

                if (nodes == null)
                    return 0;


                return nodes.GetLength(1);

            }
        }

        internal SystemSet Systems
        {
            get
            {
                return systems;
            }
        }

        internal SystemSetList SystemSets
        {
            get
            {
                return systemSets;
            }
        }


        internal Vector3 Pos
        {
            get
            {
                return pos;
            }
        }

        /// <summary>
        /// Angle of the world-space dirX vector, as computed by Vector3.Angle.
        /// </summary>
        internal double Angle
        {
            get
            {
                return dirX.Angle;
            }
        }

        /// <summary>
        /// Same matrix as MatLocal2World.
        /// </summary>
        internal Matrix4 LocalToWorldTransformation
        {
            get
            {
                return matLocal2World;
            }
        }

        /// <summary>
        /// Same matrix as InvLocal2World.
        /// </summary>
        internal Matrix4 WorldToLocalTransformation
        {
            get
            {
                return invLocal2World;
            }
        }


        /// <summary>
        /// True once RebuildGrid has found at least one field in each direction; Compute throws
        /// while fields is null.
        /// </summary>
        internal bool IsComputable
        {
            get
            {
                return FieldCountX > 0 && FieldCountY > 0;

            }
        }

        /// <summary>
        /// Swapped axes apply only when the parent asks for them; without a parent the normal
        /// orientation applies.
        /// </summary>
        internal bool DefaultDirY
        {
            get
            {
                return parent != null && parent.DefaultDirY;

            }
        }

        internal bool SwapEastWest
        {
            get
            {
                return swapEastWest;

            }
            set
            {
                swapEastWest = value;

            }
        }

        internal virtual Line3List ProfileAxes
        {
            get
            {
                return profileAxes;

            }
            set
            {
                profileAxes = value;

            }
        }


        internal Vector3 DirX
        {
            get
            {
                return dirX;

            }
        }

        internal Vector3 DirY
        {
            get
            {
                return dirY;

            }
        }


        /// <summary>
        /// Public view of matLocal2World; it is null until the local contour has been built.
        /// </summary>
        public Matrix4 MatLocal2World
        {
            get
            {

                return matLocal2World;
            }
        }

        public Matrix4 InvLocal2World
        {
            get
            {

                return invLocal2World;
            }
        }

        public Matrix4 MatInvRefPlane
        {
            get
            {

                return matInvRefPlane;
            }
        }

        /// <summary>
        /// Area contour in grid-local 2D coordinates. Compute treats contour 0 as the outer
        /// boundary and every further contour as an area to keep free.
        /// </summary>
        public Poly2Ex LocalContour
        {
            get
            {

                return contour;
            }
        }


        /// <summary>
        /// Hook for derived grids; a plain grid has no special values and returns null.
        /// </summary>
        internal virtual double[] GetSpecialValues()
        {

            return null;
        }

        /// <summary>
        /// Sets the grid up from an explicit reference plane and explicit axes. It stores the
        /// world-to-plane matrix, the origin and the directions, then builds the local contour and
        /// matrices before the field arrays, because RebuildGrid throws without a contour. Compute
        /// has to be called afterwards to place modules.
        /// </summary>
        public void Initialize(Plane referencePlane, Vector3 startPos, Vector3 gridDirX, Vector3 gridDirY)
        {

            // do test
            if (parent == null || parent.Contour == null || !parent.Contour[0].IsValid)
            {
                // Parent contour 0 has to exist and be valid before any state is changed.
                throw new BaseInvalidOperationException("Initializing a grid without valid parent area information.");
            }

            if (referencePlane == null)
                throw new BaseArgumentNullException("referencePlane");

            if (startPos == null)
                throw new BaseArgumentNullException("startPos");

            if (gridDirX == null)
                throw new BaseArgumentNullException("gridDirX");

            if (gridDirY == null)
                throw new BaseArgumentNullException("gridDirY");


            matInvRefPlane = referencePlane.CreateInverseMatrix(); // world to local


            // Values are copied into the existing readonly vectors, so later changes to the
            // caller's vectors do not reach the grid.
            pos.CopyValuesFrom(startPos);

            dirX.CopyValuesFrom(gridDirX);

            dirY.CopyValuesFrom(gridDirY);


            RebuildLocalContour();

            RebuildGrid();

        }

        /// <summary>
        /// Rebuilds the derived geometry from the parent area without resizing the field arrays.
        /// The reference plane comes from the parent contour, then the local contour, matrices,
        /// offsets and sizes are refreshed. Errors inside are logged and swallowed, leaving
        /// whatever was already set; only a missing or invalid parent contour throws.
        /// </summary>
        public void Reconstruct(bool onDeserialization)
        {

            // do test
            if (parent == null || parent.Contour == null || !parent.Contour[0].IsValid)
            {
                throw new BaseInvalidOperationException("Initializing a grid without valid parent area information.");
            }

            try
            {

                Plane refPlane = parent.Contour.GetPolygonPlane();

                // A plane whose C coefficient is below -1e-05 is inverted and the parent contour
                // is reverted with it, so the plane used always has a C of at least -1e-05. This
                // changes the parent's contour in place.
                if (refPlane.C < -1e-05)
                {
                    refPlane.Invert();
                    parent.Contour.Revert();

                }

                matInvRefPlane = refPlane.CreateInverseMatrix(); // world to local


                RebuildLocalContour();


                // The same swap as in RebuildGrid: with DefaultDirY the long field side runs along
                // local X.
                offsetX = parent.DefaultDirY ? gridOffsetY : gridOffsetX;

                offsetY = parent.DefaultDirY ? gridOffsetX : gridOffsetY;


                sizeX = parent.DefaultDirY ? fieldSizeY : fieldSizeX;

                sizeY = parent.DefaultDirY ? fieldSizeX : fieldSizeY;


                // After deserialization, the fields' system and module indices are set again from
                // the system lists.
                if (onDeserialization)
                    UpdateGridFieldSystemIndices();

            }
            catch (Exception e)
            {

                Logging.Log(this, e);

            }

        }

        /// <summary>
        /// Clears IgnoreField on every allocated field, padding included; RebuildGrid sets it again
        /// on the cells beyond the area.
        /// </summary>
        public void ResetFields()
        {
            int lenX = FieldCountX;

            int lenY = FieldCountY;

            for (int i = 0; i < lenX; ++i)
            {
                for (int j = 0; j < lenY; ++j)
                {
                    fields[i, j].IgnoreField = false;
                }
            }
        }

        /// <summary>
        /// Full rebuild from the parent, geometry first and then the arrays. RebuildGrid resets
        /// every field's system and module index, so earlier assignments are gone until
        /// UpdateGridFieldSystemIndices runs.
        /// </summary>
        public virtual void Rebuild()
        {

            Reconstruct(false);

            RebuildGrid();

        }

        /// <summary>
        /// Decides module placement, then tray placement. A field that is not ignored gets a module
        /// when its polygon lies inside contour 0 without crossing it, and neither lies inside nor
        /// crosses any further contour. Modules are numbered in loop order with index1 running
        /// fastest: if only fields (0,1), (0,2) and (1,0) qualify, they get 0, 1 and 2. Nodes are
        /// judged from these field results, so the node pass has to follow the field pass.
        /// </summary>
        public virtual void Compute()
        {

            // matLocal2World and contour exist only after RebuildLocalContour, and fields only
            // after a RebuildGrid that found a non-empty area.
            if (contour == null || contour.ContourCount == 0 || !contour[0].IsValid
                || matLocal2World == null || fields == null)
            {
                throw new BaseInvalidOperationException("Initialize grid first!");
            }


            int lenX = fields.GetLength(0);

            int lenY = fields.GetLength(1);

            if (lenX == 0 || lenY == 0)
                return;


            int posIdx = 0;

            for (int i = 0; i < lenX; ++i)
            {
                for (int j = 0; j < lenY; ++j)
                {

                    // Earlier results are cleared so that a field which no longer qualifies loses
                    // its module.
                    fields[i, j].ClearResult();

                    fields[i, j].PositionNumber = -1;


                    // Ignored fields, such as the padding outside the area, keep no module and
                    // position -1.
                    if (fields[i, j].IgnoreField)
                        continue;


                    Poly2 fieldPoly = GetGridFieldPoly(i, j);


                    // test if poly is inside boundary...
                    if (!fieldPoly.IsInside(contour[0], true, true) || fieldPoly.IsIntersecting(contour[0]))
                        continue;


                    // ...or inside/intersecting an exclude area
                    BBox2 test = fieldPoly.GetBBox();

                    // Stays false when there are no exclude contours, in which case the field is
                    // accepted.
                    bool isIntersecting = false;

                    // Contours from index 1 on are areas to keep free; a field inside one, or
                    // crossing one, is rejected.
                    for (int k = 1; k < contour.Contours.Count; ++k)
                    {

                        // polygon inside?
                        isIntersecting = fieldPoly.IsInside(contour[k]);

                        if (isIntersecting)
                            break;


                        // check bboxes first
                        BBox2 excludeBBox = contour[k].GetBBox();

                        // does fieldPoly intersect with exclude polygon?
                        if (!test.Intersect(excludeBBox))
                            continue;


                        isIntersecting = fieldPoly.IsIntersecting(contour[k]);

                        if (isIntersecting)
                            break;

                    }


                    if (!isIntersecting)
                    {

                        fields[i, j].PlaceModule = true;

                        fields[i, j].PositionNumber = posIdx;

                        ++posIdx;

                    }

                }

            }

            // The node loops run to lenX and lenY inclusive, which matches the node array being
            // one larger per dimension.
            for (int i = 0; i <= lenX; ++i)
            {
                for (int j = 0; j <= lenY; ++j)
                {

                    // clear result data each time
                    nodes[i, j].ClearResult();


                    // check if we need a tray...
                    if (NodeNeedsTray(i, j) == false)
                        continue;


                    // ...and place it
                    if (parent.DefaultDirY)
                    {

                        // In DefaultDirY mode, start and end are judged along index1. The first
                        // and last node rows always get end trays, and inner rows ask
                        // NodeGetEndTrayType.
                        if (j == 0)
                        {
                            nodes[i, j].PlaceEndTrayAtStart = true;
                        }
                        else if (j == FieldCountY)
                        {
                            nodes[i, j].PlaceEndTrayAtEnd = true;
                        }
                        else
                        {

                            // 1 marks a node where a module run starts and 2 one where it ends;
                            // any other result gives a regular tray.
                            switch (NodeGetEndTrayType(i, j))
                            {

                                case 1:
                                    nodes[i, j].PlaceEndTrayAtStart = true;
                                    break;

                                case 2:
                                    nodes[i, j].PlaceEndTrayAtEnd = true;
                                    break;

                                default:
                                    nodes[i, j].PlaceTray = true;
                                    break;

                            }

                        }

                        // Movement is set on top of the tray kind; a 0 from NodeGetTrayMovement
                        // leaves both movement flags off.
                        switch (NodeGetTrayMovement(i, j))
                        {
                            case 1:
                                nodes[i, j].MoveTrayLeft = true;
                                break;

                            case 2:
                                nodes[i, j].MoveTrayRight = true;
                                break;

                        }

                    }
                    else
                    {

                        // Without DefaultDirY the same rules apply along index0: the first and
                        // last node columns get end trays.
                        if (i == 0)
                        {
                            nodes[i, j].PlaceEndTrayAtStart = true;
                        }
                        else if (i == FieldCountX)
                        {
                            nodes[i, j].PlaceEndTrayAtEnd = true;
                        }
                        else
                        {

                            switch (NodeGetEndTrayType(i, j))
                            {

                                case 1:
                                    nodes[i, j].PlaceEndTrayAtStart = true;
                                    break;

                                case 2:
                                    nodes[i, j].PlaceEndTrayAtEnd = true;
                                    break;

                                default:
                                    nodes[i, j].PlaceTray = true;
                                    break;

                            }

                        }

                        switch (NodeGetTrayMovement(i, j))
                        {
                            case 1:
                                nodes[i, j].MoveTrayLeft = true;
                                break;

                            case 2:
                                nodes[i, j].MoveTrayRight = true;
                                break;

                        }

                    }

                }

            }

        }

        /// <summary>
        /// Turns a path-finder result into a world-space polyline from start to end that follows
        /// grid nodes. The path is read from its last entry to its first, so path[last] is the
        /// field next to start. Each field index becomes a corner node, pulled one step inward
        /// where it lies on the path's bounding box and clamped into the array. When both indices
        /// change, an extra corner keeps the line axis-parallel. poly is cleared and refilled; with
        /// fewer than two entries it holds just start and end.
        /// </summary>
        internal void Test(Poly3 poly, List<PathFinderNode> path, Vector3 start, Vector3 end)
        {

            poly.Points.Clear();


            if (path == null || path.Count < 2)
            {

                poly.Points.Add(start);
                poly.Points.Add(end);

                return;

            }


            poly.Points.Add(start);


            // tmp carries start's grid-local z, and only its x and y are replaced by node
            // coordinates, so every routed point keeps that height in the grid frame.
            Vector3 tmp = start.Transformed(invLocal2World);


            int last = path.Count - 1;

            int next = last - 1;


            // hori1 and vert1 give the overall direction from the first field walked to the last;
            // hori2 and vert2 give the direction of the first step. The first step decides the
            // start corner, and the overall direction does so only when the first step does not
            // move along that axis.
            GridDirHori hori1 = GetHoriDirection(path[last].X, path[0].X);

            GridDirVert vert1 = GetVertDirection(path[last].Y, path[0].Y);


            GridDirHori hori2 = GetHoriDirection(path[last].X, path[next].X);

            GridDirVert vert2 = GetVertDirection(path[last].Y, path[next].Y);


            // min starts at 65535 so that any path index replaces it; max starts at 0.
            GridIndex min = new GridIndex(65535, 65535);
            GridIndex max = new GridIndex(0, 0);

            foreach (PathFinderNode node in path)
            {

                if (node.X < min.Index0)
                    min.Index0 = node.X;

                if (node.Y < min.Index1)
                    min.Index1 = node.Y;


                if (node.X > max.Index0)
                    max.Index0 = node.X;

                if (node.Y > max.Index1)
                    max.Index1 = node.Y;

            }


            // A Left step uses node X itself, the field's edge toward lower index0; anything else
            // uses node X + 1. For example, path[last].X = 3 and path[next].X = 2 give start_x 3,
            // while path[next].X = 4 gives 4.
            int start_x = 0;

            if (hori2 == GridDirHori.Left)
            {
                start_x = path[last].X;
            }
            else if (hori2 == GridDirHori.None && hori1 == GridDirHori.Left)
            {
                start_x = path[last].X;

            }
            else
            {
                start_x = path[last].X + 1;
            }


            // The same rule along index1: a Bottom step uses node Y, anything else Y + 1.
            int start_y = 0;

            if (vert2 == GridDirVert.Bottom)
            {
                start_y = path[last].Y;
            }
            else if (vert2 == GridDirVert.None && vert1 == GridDirVert.Bottom)
            {
                start_y = path[last].Y;

            }
            else
            {
                start_y = path[last].Y + 1;
            }


            Vector2 nodePoint = GetGridNodePoint(start_x, start_y);

            tmp.x = nodePoint.x;
            tmp.y = nodePoint.y;


            poly.Points.Add(tmp.Transformed(matLocal2World));


            int i0 = start_x;

            int j0 = start_y;


            // Walks backwards from the last entry to the second, with each step heading to path[i
            // - 1].
            for (int i = path.Count - 1; i > 0; --i)
            {

                int old_i0 = i0;

                int old_j0 = j0;


                hori1 = GetHoriDirection(path[i].X, path[i - 1].X);

                vert1 = GetVertDirection(path[i].Y, path[i - 1].Y);


                i0 = path[i - 1].X;

                j0 = path[i - 1].Y;


                // Entries on the edge of the path's bounding box are moved one node inward. With
                // path X values from 2 to 6, an entry at 6 becomes node 5 and an entry at 2
                // becomes node 3.
                if (j0 == max.Index1)
                    j0 -= 1;

                if (j0 == min.Index1)
                    j0 += 1;


                if (i0 == max.Index0)
                    i0 -= 1;

                if (i0 == min.Index0)
                    i0 += 1;


                // Clamping keeps the adjusted indices inside the field array before the lookups
                // below.
                i0 = ClampFieldIndex(i0, 0);

                j0 = ClampFieldIndex(j0, 1);


                // If the chosen field holds no module, the index is nudged. Without horizontal
                // movement, index0 moves up one when the field before it is also free. Without
                // vertical movement the same applies along index1, and index0 may then move once
                // more when the field on the old row is free.
                if (fields[i0, j0].PlaceModule == false)
                {

                    if (hori1 == GridDirHori.None
                        && fields[i0 - 1, j0].PlaceModule == false) i0 += 1;

                    if (vert1 == GridDirVert.None
                        && fields[i0, j0 - 1].PlaceModule == false)
                    {
                        j0 += 1;

                        if (old_i0 != i0 && old_j0 != j0
                            && fields[i0, old_j0].PlaceModule == false) i0 += 1;
                    }

                }


                // When both indices changed, an intermediate corner at (i0, old_j0) is added
                // first, so the segment turns at a right angle instead of running diagonally.
                if (old_i0 != i0 && old_j0 != j0)
                {

                    nodePoint = GetGridNodePoint(i0, old_j0);
                    tmp.x = nodePoint.x;
                    tmp.y = nodePoint.y;
                    poly.Points.Add(tmp.Transformed(matLocal2World));

                    nodePoint = GetGridNodePoint(i0, j0);
                    tmp.x = nodePoint.x;
                    tmp.y = nodePoint.y;
                    poly.Points.Add(tmp.Transformed(matLocal2World));

                }
                else
                {

                    nodePoint = GetGridNodePoint(i0, j0);
                    tmp.x = nodePoint.x;
                    tmp.y = nodePoint.y;
                    poly.Points.Add(tmp.Transformed(matLocal2World));

                }

            }


            // Duplicate points, for example from steps that landed on the same node, are removed
            // at the end.
            poly.Points.Add(end);

            poly.RemoveDuplicates();

        }

        public virtual Vector2 GetGridNodePoint(GridIndex nodeIndex)
        {

            return GetGridNodePoint(nodeIndex.Index0, nodeIndex.Index1);

        }

        /// <summary>
        /// Local 2D position of node (index0, index1): the offset plus the index times the node
        /// step. For example, offsetX 0.5, sizeX 1.12 and index0 3 give x = 3.86. index0 is checked
        /// against the node length and index1 against the field length, so index1 may reach
        /// FieldCountY, the last node row; no array element is read.
        /// </summary>
        public virtual Vector2 GetGridNodePoint(int index0, int index1)
        {

            int lenX = nodes.GetLength(0);

            if (index0 < 0 || index0 > lenX)
            {
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");
            }


            int lenY = fields.GetLength(1);

            if (index1 < 0 || index1 > lenY)
            {
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");
            }


            return new Vector2(offsetX + index0 * sizeX, offsetY + index1 * sizeY);
        }

        public virtual Vector2 GetGridFieldPoint(GridIndex fieldIndex)
        {

            return GetGridFieldPoint(fieldIndex.Index0, fieldIndex.Index1);

        }

        /// <summary>
        /// Centre of field (index0, index1): its first node plus half a step in each direction. For
        /// example, offsetX 0 and sizeX 1.12 put field 2 at x = 2.8.
        /// </summary>
        public virtual Vector2 GetGridFieldPoint(int index0, int index1)
        {

            int lenX = fields.GetLength(0);

            if (index0 < 0 || index0 > lenX)
            {
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");
            }


            int lenY = fields.GetLength(1);

            if (index1 < 0 || index1 > lenY)
            {
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");
            }


            return new Vector2(
                offsetX + index0 * sizeX + 0.5 * sizeX,
                offsetY + index1 * sizeY + 0.5 * sizeY);
        }

        public virtual Vector2 GetGridFieldTextPos(GridIndex fieldIndex, bool left)
        {

            return GetGridFieldTextPos(fieldIndex.Index0, fieldIndex.Index1, left);

        }

        /// <summary>
        /// Label position inside a field, a quarter of the long field side (fieldSizeY) from the
        /// centre along the axis that side lies on: local X in DefaultDirY mode, local Y otherwise.
        /// With 2.861 that is about 0.715. Setting left moves the label toward smaller x, or toward
        /// larger y in the other mode.
        /// </summary>
        public virtual Vector2 GetGridFieldTextPos(int index0, int index1, bool left)
        {

            int lenX = fields.GetLength(0);

            if (index0 < 0 || index0 > lenX)
            {
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");
            }


            int lenY = fields.GetLength(1);

            if (index1 < 0 || index1 > lenY)
            {
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");
            }

            Vector2 textPos = GetGridFieldPoint(index0, index1);

            if (left == true)
            {

                if (DefaultDirY == true)
                {
                    textPos.x -= 0.25 * fieldSizeY;

                }
                else
                {
                    textPos.y += 0.25 * fieldSizeY;

                }

            }
            else
            {

                if (DefaultDirY == true)
                {
                    textPos.x += 0.25 * fieldSizeY;

                }
                else
                {
                    textPos.y -= 0.25 * fieldSizeY;

                }

            }

            return textPos;
        }

        public virtual Poly2 GetGridFieldPoly(GridIndex fieldIndex)
        {

            return GetGridFieldPoly(fieldIndex.Index0, fieldIndex.Index1);

        }

        /// <summary>
        /// Field outline through its four corner nodes in the order (i, j), (i + 1, j), (i + 1, j +
        /// 1), (i, j + 1); GetGridNodePoint checks the node indices again.
        /// </summary>
        public virtual Poly2 GetGridFieldPoly(int index0, int index1)
        {

            int lenX = fields.GetLength(0);

            if (index0 < 0 || index0 > lenX)
            {
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");
            }


            int lenY = fields.GetLength(1);

            if (index1 < 0 || index1 > lenY)
            {
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");
            }


            Poly2 poly = new Poly2(4, true);

            poly.AddPoint(GetGridNodePoint(index0, index1));
            poly.AddPoint(GetGridNodePoint(index0 + 1, index1));
            poly.AddPoint(GetGridNodePoint(index0 + 1, index1 + 1));
            poly.AddPoint(GetGridNodePoint(index0, index1 + 1));

            return poly;
        }

        public virtual BBox2 GetGridFieldBounds(GridIndex fieldIndex)
        {

            return GetGridFieldBounds(fieldIndex.Index0, fieldIndex.Index1);

        }

        /// <summary>
        /// Axis-aligned box from the field's first corner node to its opposite corner.
        /// </summary>
        public virtual BBox2 GetGridFieldBounds(int index0, int index1)
        {

            int lenX = fields.GetLength(0);

            if (index0 < 0 || index0 > lenX)
            {
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");
            }


            int lenY = fields.GetLength(1);

            if (index1 < 0 || index1 > lenY)
            {
                throw new BaseArgumentOutOfRangeException("node", "Invalid grid index.");
            }


            return new BBox2(GetGridNodePoint(index0, index1), GetGridNodePoint(index0 + 1, index1 + 1));
        }

        /// <summary>
        /// Converts a local point to a field index: the distance from the first node divided by the
        /// step, truncated toward zero, then clamped into the field array, so outside points map to
        /// border fields. With offsetX 0 and sizeX 1.12, x = 3.5 gives 3, x = -2 gives -1 and is
        /// clamped to 0, and x = 200 gives 178 and is clamped to the last index.
        /// </summary>
        public virtual GridIndex GetGridFieldIndex(double posX, double posY)
        {

            int i1 = ClampFieldIndex((int)((posX - offsetX) / sizeX), 0);

            int i2 = ClampFieldIndex((int)((posY - offsetY) / sizeY), 1);

            return new GridIndex(i1, i2);

        }

        /// <summary>
        /// Converts a world point to a field index; the transformed z is ignored.
        /// </summary>
        public virtual GridIndex GetGridFieldIndex(Vector3 position)
        {

            Vector3 inside = position.Transformed(invLocal2World);


            return GetGridFieldIndex(inside.x, inside.y);

        }

        /// <summary>
        /// Finds the free field next to the module area on the way from sourcePos to targetPos. A
        /// source field that already holds a module is returned as is. Otherwise the index steps
        /// toward the target, one index per axis per pass, keeping a step only if that field's
        /// outline meets the straight local line from source to target. It stops at a module field,
        /// at the target or after 100 passes. A module hit has its last step undone per moving
        /// axis; reaching the target returns the source's own field.
        /// </summary>
        public virtual GridIndex GetValidGridFieldIndex(Vector3 sourcePos, Vector3 targetPos)
        {

            GridIndex sourceIdx = GetGridFieldIndex(sourcePos);

            GridIndex destIdx = GetGridFieldIndex(targetPos);


            bool b = fields[sourceIdx.Index0, sourceIdx.Index1].PlaceModule;

            if (b == true)
                return sourceIdx;


            Vector3 sourceInside = sourcePos.Transformed(invLocal2World);

            Vector3 destInside = targetPos.Transformed(invLocal2World);


            // Directions are taken once from the source field to the target field and stay fixed
            // during the walk.
            GridDirHori dirHori = GetHoriDirection(sourceIdx.Index0, destIdx.Index0);

            GridDirVert dirVert = GetVertDirection(sourceIdx.Index1, destIdx.Index1);


            Line2 line = new Line2(new Vector2(sourceInside), new Vector2(destInside));


            // Pass counter; if no step meets the line, the index stays where it is and the loop
            // ends after 100 passes.
            int i = 0;

            do
            {

                // work back to source
                // prevents picking grid spot around MLE
                if (dirHori == GridDirHori.Left
                    && sourceIdx.Index0 > destIdx.Index0)
                {
                    sourceIdx.Index0 -= 1;

                    if (GridFieldIntersectsLine(sourceIdx, line) == false)
                        sourceIdx.Index0 += 1;

                }

                if (dirHori == GridDirHori.Right
                    && sourceIdx.Index0 < destIdx.Index0)
                {
                    sourceIdx.Index0 += 1;

                    if (GridFieldIntersectsLine(sourceIdx, line) == false)
                        sourceIdx.Index0 -= 1;

                }


                if (dirVert == GridDirVert.Top
                    && sourceIdx.Index1 < destIdx.Index1)
                {
                    sourceIdx.Index1 += 1;

                    if (GridFieldIntersectsLine(sourceIdx, line) == false)
                        sourceIdx.Index1 -= 1;

                }

                if (dirVert == GridDirVert.Bottom
                    && sourceIdx.Index1 > destIdx.Index1)
                {
                    sourceIdx.Index1 -= 1;

                    if (GridFieldIntersectsLine(sourceIdx, line) == false)
                        sourceIdx.Index1 += 1;

                }


                b = fields[sourceIdx.Index0, sourceIdx.Index1].PlaceModule;

                ++i;


            } while (b == false && sourceIdx != destIdx && i < 100);


            // Steps back one field on each moving axis, undoing the move onto the module field.
            if (b == true && sourceIdx != destIdx)
            {

                if (dirHori == GridDirHori.Left)
                    sourceIdx.Index0 += 1;

                if (dirHori == GridDirHori.Right)
                    sourceIdx.Index0 -= 1;


                if (dirVert == GridDirVert.Top)
                    sourceIdx.Index1 -= 1;

                if (dirVert == GridDirVert.Bottom)
                    sourceIdx.Index1 += 1;

            }


            if (sourceIdx == destIdx)
                return GetGridFieldIndex(sourcePos);


            sourceIdx.Index0 = ClampFieldIndex(sourceIdx.Index0, 0);

            sourceIdx.Index1 = ClampFieldIndex(sourceIdx.Index1, 1);


            return sourceIdx;

        }

        /// <summary>
        /// Counts placed results. Fields are counted only when fieldsFlags includes PlaceModule; if
        /// Assigned is also set, only fields with a SystemDefinitionIndex of zero or more count.
        /// Each node with any tray adds one for every requested tray flag it carries, so a node
        /// with both PlaceTray and an end flag, both requested, counts twice. Field and node counts
        /// are summed into one number.
        /// </summary>
        public virtual int GetNumberOfResultingItems(GridFieldResultFlags fieldsFlags, GridNodeResultFlags nodeFlags)
        {

            int lenX = FieldCountX;

            int lenY = FieldCountY;

            // No fields means no nodes either, so there is nothing to count.
            if (lenX == 0 || lenY == 0)
                return 0;


            int retVal = 0;


            if ((int)GridFieldResultFlags.PlaceModule == (int)(fieldsFlags & GridFieldResultFlags.PlaceModule))
            {

                for (int i = 0; i < lenX; ++i)
                {
                    for (int j = 0; j < lenY; ++j)
                    {

                        if (fields[i, j].PlaceModule == false)
                            continue;


                        if ((int)GridFieldResultFlags.Assigned == (int)(fieldsFlags & GridFieldResultFlags.Assigned))
                        {

                            if (fields[i, j].SystemIndex.SystemDefinitionIndex >= 0)
                                ++retVal;

                        }
                        else
                        {
                            ++retVal;
                        }
                    }
                }
            }


            if (nodeFlags != GridNodeResultFlags.None)
            {

                for (int i = 0; i <= lenX; ++i)
                {
                    for (int j = 0; j <= lenY; ++j)
                    {

                        if (nodes[i, j].PlaceAnyTray == false)
                            continue;


                        if ((int)GridNodeResultFlags.PlaceTray == (int)(nodeFlags & GridNodeResultFlags.PlaceTray)
                            && nodes[i, j].PlaceTray == true)
                            ++retVal;


                        if ((int)GridNodeResultFlags.PlaceEndTrayAtStart == (int)(nodeFlags & GridNodeResultFlags.PlaceEndTrayAtStart)
                            && nodes[i, j].PlaceEndTrayAtStart == true)
                            ++retVal;


                        if ((int)GridNodeResultFlags.PlaceEndTrayAtEnd == (int)(nodeFlags & GridNodeResultFlags.PlaceEndTrayAtEnd)
                            && nodes[i, j].PlaceEndTrayAtEnd == true)
                            ++retVal;

                    }
                }
            }

            return retVal;
        }


        /// <summary>
        /// Keeps an index inside dimension dim of the field array: negative values give 0, and
        /// values at or past the length give length - 1. fields has to be allocated.
        /// </summary>
        private int ClampFieldIndex(int val, int dim)
        {

            if (val < 0)
                return 0;


            int len = fields.GetLength(dim);

            if (val >= len)
                return len - 1;


            return val;

        }

        /// <summary>
        /// Resolves a system index. A SystemSetIndex below zero picks from the loose systems list,
        /// otherwise from that set; any index outside its list gives null instead of throwing.
        /// </summary>
        public virtual SystemDefinition GetSystemDefinition(SystemIndex systemIndex)
        {

            if (systemIndex.SystemSetIndex < 0)
            {

                if (systemIndex.SystemDefinitionIndex < 0
                    || systemIndex.SystemDefinitionIndex >= systems.Count)
                {
                    return null;
                }
                else
                {
                    return systems[systemIndex.SystemDefinitionIndex];

                }

            }
            else
            {

                if (systemIndex.SystemSetIndex >= systemSets.Count)
                {
                    return null;
                }

                if (systemIndex.SystemDefinitionIndex < 0
                    || systemIndex.SystemDefinitionIndex >= systemSets[systemIndex.SystemSetIndex].Count)
                {
                    return null;
                }
                else
                {
                    return systemSets[systemIndex.SystemSetIndex][systemIndex.SystemDefinitionIndex];

                }

            }

        }

        /// <summary>
        /// Rewrites every field's system and module index from the system lists, after clearing all
        /// fields. Entry j of loose system i sets SystemIndex (-1, i) and ModuleIndex j on the
        /// field it names. Entry k of definition j in set i sets (i, j) and k. Set entries are
        /// written last, so they win where a field is named twice. A failing entry is logged and
        /// the loop goes on.
        /// </summary>
        public virtual void UpdateGridFieldSystemIndices()
        {

            if (fields == null)
                return;


            int len0 = fields.GetLength(0);

            int len1 = fields.GetLength(1);


            for (int i = 0; i < len0; ++i)
            {
                for (int j = 0; j < len1; ++j)
                {
                    fields[i, j].ClearIndices();
                }
            }


            for (int i = 0; i < systems.Count; ++i)
            {
                for (int j = 0; j < systems[i].Count; ++j)
                {

                    try
                    {

                        fields[systems[i][j].Index0, systems[i][j].Index1].SystemIndex = new SystemIndex(-1, i);

                        fields[systems[i][j].Index0, systems[i][j].Index1].ModuleIndex = j;

                    }
                    catch (Exception ex)
                    {
                        Logging.Log(this, ex);

                    }               
                }

            }


            for (int i = 0; i < systemSets.Count; ++i)
            {
                for (int j = 0; j < systemSets[i].Count; ++j)
                {
                    for (int k = 0; k < systemSets[i][j].Count; ++k)
                    {

                        try
                        {

                            fields[systemSets[i][j][k].Index0, systemSets[i][j][k].Index1].SystemIndex = new SystemIndex(i, j);

                            fields[systemSets[i][j][k].Index0, systemSets[i][j][k].Index1].ModuleIndex = k;

                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);

                        }              
                    }

                }

            }

        }

        /// <summary>
        /// Attaches the grid to other area properties; nothing is rebuilt.
        /// </summary>
        internal void SetParent(SolarAreaProperties props)
        {
            parent = props;
        }

        /// <summary>
        /// Attaches the grid to the given area (a copied grid still points at the original one).
        /// </summary>
        internal virtual void SetArea(BaseSolarArea area)
        {
            SetParent(area.Props);
        }

        /// <summary>
        /// The area's plant properties were replaced or read again: the grid is attached to them.
        /// </summary>
        internal virtual void PlantTypeChanged(SolarAreaProperties props)
        {
            SetParent(props);
        }

        /// <summary>
        /// Builds the module layout of the grid for the given area again; a plain grid keeps no
        /// module layout.
        /// </summary>
        internal virtual void CreateModuleLayoutCache(BaseSolarArea area)
        {
        }

        /// <summary>
        /// Copies this grid's state into cloneGrid. The parent, matrices, local contour, effective
        /// offsets and sizes, grid offsets and swapEastWest are always copied. Fields and nodes,
        /// the origin and axis values and the shared profile axes are copied only when
        /// noGridDataCopy is false.
        /// </summary>
        internal virtual void CopyValuesTo(Grid cloneGrid, bool noGridDataCopy)
        {

            cloneGrid.parent = parent;

            // true is passed when the caller has already copied the arrays and vectors, as the
            // copy constructor does.
            if (noGridDataCopy == false)
            {

                // entity data
                int count0 = System.Math.Min(FieldCountX, cloneGrid.FieldCountX);

                int count1 = System.Math.Min(FieldCountY, cloneGrid.FieldCountY);

                for (int i = 0; i < count0; ++i)
                {
                    for (int j = 0; j < count1; ++j)
                    {
                        cloneGrid.fields[i, j] = fields[i, j];
                    }
                }


                // node data
                count0 = System.Math.Min(NodeCountX, cloneGrid.NodeCountX);

                count1 = System.Math.Min(NodeCountY, cloneGrid.NodeCountY);

                for (int i = 0; i < count0; ++i)
                {
                    for (int j = 0; j < count1; ++j)
                    {
                        cloneGrid.nodes[i, j] = nodes[i, j];
                    }
                }


                cloneGrid.pos.CopyValuesFrom(pos);

                cloneGrid.dirX.CopyValuesFrom(dirX);

                cloneGrid.dirY.CopyValuesFrom(dirY);

                cloneGrid.profileAxes = profileAxes;

            }


            // local to world
            if (matLocal2World != null)
            {

                // Existing target matrices are overwritten in place, and missing ones are created
                // as copies; invLocal2World is expected whenever matLocal2World is set.
                if (cloneGrid.matLocal2World == null)
                {
                    cloneGrid.matLocal2World = new Matrix4(matLocal2World);

                }
                else
                {
                    cloneGrid.matLocal2World.CopyValuesFrom(matLocal2World);

                }

                if (cloneGrid.invLocal2World == null)
                {
                    cloneGrid.invLocal2World = new Matrix4(invLocal2World);

                }
                else
                {
                    cloneGrid.invLocal2World.CopyValuesFrom(invLocal2World);

                }

            }
            else
            {

                // A source without geometry leaves the target without it too.
                cloneGrid.matLocal2World = null;

                cloneGrid.invLocal2World = null;

            }
            // world to local reference plane
            if (matInvRefPlane != null)
            {

                if (cloneGrid.matInvRefPlane == null)
                {
                    cloneGrid.matInvRefPlane = new Matrix4(matInvRefPlane);

                }
                else
                {
                    cloneGrid.matInvRefPlane.CopyValuesFrom(matInvRefPlane);

                }

            }
            else
            {

                cloneGrid.matInvRefPlane = null;

            }
            // local contour
            if (contour != null)
            {

                if (cloneGrid.contour == null)
                {
                    cloneGrid.contour = new Poly2Ex(contour);

                }
                else
                {
                    cloneGrid.contour.CopyValuesFrom(contour);

                }

            }
            else
            {
                cloneGrid.contour = null;

            }


            cloneGrid.offsetX = offsetX;

            cloneGrid.offsetY = offsetY;


            cloneGrid.sizeX = sizeX;

            cloneGrid.sizeY = sizeY;


            cloneGrid.gridOffsetX = gridOffsetX;

            cloneGrid.gridOffsetY = gridOffsetY;

            cloneGrid.swapEastWest = swapEastWest;

        }

        /// <summary>
        /// Removes every null entry from systemSets, one per pass: each pass removes the null found
        /// by the previous scan and then scans again from the start. For example, [A, null, B,
        /// null] loses index 1, then index 2, leaving [A, B].
        /// </summary>
        private void ReleaseEmptySystemSets()
        {

            if (systemSets == null || systemSets.Count == 0)
                return;


            int delId = -1;

            do
            {
                if (delId >= 0)
                {
                    systemSets.RemoveAt(delId);
                }


                delId = -1;
                for (int i = 0; i < systemSets.Count; ++i)
                {
                    if (systemSets[i] == null)
                    {
                        delId = i;

                        break;

                    }

                }

            }
            while (delId >= 0);

        }

        /// <summary>
        /// Brings the parent contour into the grid-local frame. It goes into the reference plane
        /// with matInvRefPlane, is shifted so that pos becomes the origin, and is rotated about Z
        /// by the angle of dirX as seen in the plane. The contours are then flattened to their x
        /// and y. matLocal2World applies the inverse steps in reverse order: rotation by minus the
        /// angle, shift back by o, then the plane back to world. matInvRefPlane has to be set
        /// first.
        /// </summary>
        protected virtual void RebuildLocalContour()
        {

            Poly3Ex local = new Poly3Ex(parent.Contour);

            local.Transform(matInvRefPlane);


            Vector3 o = pos.Transformed(matInvRefPlane);

            Vector3 d = dirX.Transformed(matInvRefPlane);

            d.Normalize();

            local.Translate(-o);

            local.Rotate(Vector3.zeroVector, Vector3.unitZ, d.Angle);


            // The existing contour object is cleared and refilled rather than replaced, so
            // references taken from LocalContour see the new geometry.
            if (contour == null)
                contour = new Poly2Ex(local.ContourCount);
            else
                contour.Contours.Clear();


            foreach (Poly3 poly3 in local.Contours)
            {
                contour.Contours.Add(new Poly2(poly3, Util.AxisType.xy));

            }


            //
            // local to world

            matLocal2World = Matrix4.RotationZ(-d.Angle);

            matLocal2World.PostTranslate(o);
            matLocal2World.PostConcat(matInvRefPlane.Inverse());

            invLocal2World = matLocal2World.Inverse();

        }

        /// <summary>
        /// Sizes the field and node arrays from the local contour. Arrays are padded with GetMaxLen
        /// and reused when the padded size is unchanged, and cells at or past the real count get
        /// IgnoreField. A count of zero or less in either direction drops both arrays, after which
        /// IsComputable is false.
        /// </summary>
        protected virtual void RebuildGrid()
        {

            if (contour == null)
                throw new BaseInvalidOperationException("Rebuild local contour before creating the grid!");


            offsetX = parent.DefaultDirY ? gridOffsetY : gridOffsetX;

            offsetY = parent.DefaultDirY ? gridOffsetX : gridOffsetY;


            sizeX = parent.DefaultDirY ? fieldSizeY : fieldSizeX;

            sizeY = parent.DefaultDirY ? fieldSizeX : fieldSizeY;


            BBox2 bounds = contour.GetBBox();

            // Setting min to 0 measures width and height from the local origin at pos, not from
            // the contour's own lower corner.
            bounds.min.x = 0;

            bounds.min.y = 0;


            // Number of real fields is the rounded quotient of the remaining length by the step:
            // width 10, offsetX 0 and sizeX 1.12 give 8.93, rounded to 9.
            int cntX = Util.RoundToInt((bounds.Width - offsetX) / sizeX);

            int cntY = Util.RoundToInt((bounds.Height - offsetY) / sizeY);


            if (cntX > 0 && cntY > 0)
            {

                int lenX = GetMaxLen(cntX);

                int lenY = GetMaxLen(cntY);

                // Reused arrays keep their old results. ResetFields clears only IgnoreField, the
                // loop below resets the indices, and Compute clears the rest.
                if (fields == null || fields.GetLength(0) != lenX || fields.GetLength(1) != lenY)
                    fields = new GridField[lenX, lenY];
                else
                    ResetFields();


                // Nodes follow the padded field length plus one, also when the field array was
                // reused.
                if (nodes == null || nodes.GetLength(0) != lenX + 1 || nodes.GetLength(1) != lenY + 1)
                    nodes = new GridNode[lenX + 1, lenY + 1];


                for (int i = 0; i < lenX; ++i)
                {
                    for (int j = 0; j < lenY; ++j)
                    {

                        // Every cell starts without a system assignment.
                        fields[i, j].ModuleIndex = -1;

                        fields[i, j].SystemIndex = new SystemIndex(-1, -1);

                        if (i >= cntX || j >= cntY)
                            fields[i, j].IgnoreField = true;
                    }
                }

            }
            else
            {

                // nothing to do
                fields = null;

                nodes = null;

            }

        }

        internal virtual void DoSpecialWork(object param)
        {
        }

        /// <summary>
        /// A node needs a tray when any of the up to four fields it touches holds a module: (i - 1,
        /// j - 1), (i, j - 1), (i - 1, j) and (i, j). On the first and last node row and column,
        /// the fields outside the grid are left out; corner node (0, 0), for example, looks only at
        /// field (0, 0).
        /// </summary>
        protected virtual bool NodeNeedsTray(int index0, int index1)
        {

            if (index0 == 0)
            {
                if (index1 == 0)
                {
                    return fields[index0, index1].PlaceModule;
                }
                else if (index1 == FieldCountY)
                {
                    return fields[index0, index1 - 1].PlaceModule;
                }
                else
                {
                    return fields[index0, index1].PlaceModule || fields[index0, index1 - 1].PlaceModule;
                }
            }
            else if (index0 == FieldCountX)
            {
                if (index1 == 0)
                {
                    return fields[index0 - 1, index1].PlaceModule;
                }
                else if (index1 == FieldCountY)
                {
                    return fields[index0 - 1, index1 - 1].PlaceModule;
                }
                else
                {
                    return fields[index0 - 1, index1].PlaceModule || fields[index0 - 1, index1 - 1].PlaceModule;
                }
            }
            else if (index1 == 0)
            {
                return fields[index0 - 1, index1].PlaceModule || fields[index0, index1].PlaceModule;
            }
            else if (index1 == FieldCountY)
            {
                return fields[index0 - 1, index1 - 1].PlaceModule || fields[index0, index1 - 1].PlaceModule;
            }


            return fields[index0 - 1, index1].PlaceModule
                || fields[index0, index1].PlaceModule
                || fields[index0 - 1, index1 - 1].PlaceModule
                || fields[index0, index1 - 1].PlaceModule;

        }

        /// <summary>
        /// Decides whether a node that needs a tray starts (1) or ends (2) a run of modules. With
        /// DefaultDirY the run is read along index1: a node ends a run when fields at index1 - 1
        /// hold a module and fields at index1 do not, and starts one in the reverse case. Without
        /// it the run is read along index0, and first and last columns give 1 and 2 next to any
        /// module. Compute calls this only for inner rows or columns.
        /// </summary>
        protected virtual int NodeGetEndTrayType(int index0, int index1)
        {
            // 0 - none, 1 - start, 2 - end

            if (parent.DefaultDirY)
            {

                if (index0 == 0)
                {

                    if (index1 == 0)
                    {

                        if (fields[index0, index1].PlaceModule == false)
                            return 0;

                        return 1;

                    }
                    else if (index1 == FieldCountY)
                    {

                        if (fields[index0, index1 - 1].PlaceModule == false)
                            return 0;

                        return 2;

                    }
                    else
                    {

                        if (fields[index0, index1].PlaceModule == false
                            && fields[index0, index1 - 1].PlaceModule == true)
                            return 2;

                        if (fields[index0, index1].PlaceModule == true
                            && fields[index0, index1 - 1].PlaceModule == false)
                            return 1;

                        return 0;

                    }

                }
                else if (index0 == FieldCountX)
                {

                    if (index1 == 0)
                    {

                        if (fields[index0 - 1, index1].PlaceModule == false)
                            return 0;

                        return 1;

                    }
                    else if (index1 == FieldCountY)
                    {

                        if (fields[index0 - 1, index1 - 1].PlaceModule == false)
                            return 0;

                        return 2;

                    }
                    else
                    {

                        if (fields[index0 - 1, index1].PlaceModule == false
                            && fields[index0 - 1, index1 - 1].PlaceModule == true)
                            return 2;

                        if (fields[index0 - 1, index1].PlaceModule == true
                            && fields[index0 - 1, index1 - 1].PlaceModule == false)
                            return 1;

                        return 0;

                    }

                }
                else
                {

                    if (index1 == 0)
                    {

                        if (fields[index0 - 1, index1].PlaceModule == false
                            && fields[index0, index1].PlaceModule == false)
                            return 0;

                        return 1;

                    }
                    else if (index1 == FieldCountY)
                    {

                        if (fields[index0 - 1, index1 - 1].PlaceModule == false
                            && fields[index0, index1 - 1].PlaceModule == false)
                            return 0;

                        return 2;

                    }
                    else
                    {

                        if (fields[index0 - 1, index1].PlaceModule == false
                            && fields[index0, index1].PlaceModule == false
                            && (fields[index0 - 1, index1 - 1].PlaceModule == true
                            || fields[index0, index1 - 1].PlaceModule == true))
                            return 2;

                        if (fields[index0 - 1, index1 - 1].PlaceModule == false
                            && fields[index0, index1 - 1].PlaceModule == false
                            && (fields[index0 - 1, index1].PlaceModule == true
                            || fields[index0, index1].PlaceModule == true))
                            return 1;

                        return 0;
                    }

                }

            }
            else
            {

                if (index0 == 0)
                {

                    if (index1 == 0)
                    {

                        if (fields[index0, index1].PlaceModule == false)
                            return 0;

                        return 1;

                    }
                    else if (index1 == FieldCountY)
                    {

                        if (fields[index0, index1 - 1].PlaceModule == false)
                            return 0;

                        return 1;

                    }
                    else
                    {

                        if (fields[index0, index1 - 1].PlaceModule == false
                            && fields[index0, index1].PlaceModule == false)
                            return 0;

                        return 1;

                    }

                }
                else if (index0 == FieldCountX)
                {

                    if (index1 == 0)
                    {

                        if (fields[index0 - 1, index1].PlaceModule == false)
                            return 0;

                        return 2;

                    }
                    else if (index1 == FieldCountY)
                    {

                        if (fields[index0 - 1, index1 - 1].PlaceModule == false)
                            return 0;

                        return 2;

                    }
                    else
                    {

                        if (fields[index0 - 1, index1 - 1].PlaceModule == false
                            && fields[index0 - 1, index1].PlaceModule == false)
                            return 0;

                        return 2;

                    }

                }
                else
                {

                    if (index1 == 0)
                    {

                        if (fields[index0 - 1, index1].PlaceModule == true
                            && fields[index0, index1].PlaceModule == false)
                            return 2;

                        if (fields[index0 - 1, index1].PlaceModule == false
                            && fields[index0, index1].PlaceModule == true)
                            return 1;

                        return 0;

                    }
                    else if (index1 == FieldCountY)
                    {

                        if (fields[index0 - 1, index1 - 1].PlaceModule == true
                            && fields[index0, index1 - 1].PlaceModule == false)
                            return 2;

                        if (fields[index0 - 1, index1 - 1].PlaceModule == false
                            && fields[index0, index1 - 1].PlaceModule == true)
                            return 1;

                        return 0;

                    }
                    else
                    {

                        if (fields[index0, index1].PlaceModule == false
                            && fields[index0, index1 - 1].PlaceModule == false
                            && (fields[index0 - 1, index1].PlaceModule == true
                            || fields[index0 - 1, index1 - 1].PlaceModule == true))
                            return 2;

                        if (fields[index0 - 1, index1].PlaceModule == false
                            && fields[index0 - 1, index1 - 1].PlaceModule == false
                            && (fields[index0, index1].PlaceModule == true
                            || fields[index0, index1 - 1].PlaceModule == true))
                            return 1;

                        return 0;

                    }

                }

            }

        }

        /// <summary>
        /// Chooses a sideways move for a tray: 1 sets MoveTrayLeft, 2 sets MoveTrayRight. With
        /// DefaultDirY the sides lie along index0: the first node column gives 2, the last gives 1,
        /// and inside both fields free at index0 - 1 give 2 and both free at index0 give 1. Without
        /// DefaultDirY the sides lie along index1: every node on row 0 gives 1, every node on the
        /// last row gives 2, free fields at index1 give 2 and free fields at index1 - 1 give 1.
        /// </summary>
        protected virtual int NodeGetTrayMovement(int index0, int index1)
        {
            // 0 - none, 1 - left, 2 - right

            if (parent.DefaultDirY)
            {

                if (index0 == 0)
                    return 2;


                if (index0 == FieldCountX)
                    return 1;


                if (index0 > 0 && index0 < FieldCountX && index1 == 0)
                {

                    if (fields[index0 - 1, index1].PlaceModule == false)
                        return 2;

                    if (fields[index0, index1].PlaceModule == false)
                        return 1;

                    return 0;
                }

                if (index0 > 0 && index0 < FieldCountX && index1 == FieldCountY)
                {

                    if (fields[index0 - 1, index1 - 1].PlaceModule == false)
                        return 2;

                    if (fields[index0, index1 - 1].PlaceModule == false)
                        return 1;

                    return 0;
                }


                if (fields[index0 - 1, index1 - 1].PlaceModule == false
                    && fields[index0 - 1, index1].PlaceModule == false)
                    return 2;


                if (fields[index0, index1 - 1].PlaceModule == false
                    && fields[index0, index1].PlaceModule == false)
                    return 1;


                return 0;
            }
            else
            {

                if (index0 == 0 && index1 == 0)
                    return 1;

                if (index0 == 0 && index1 == FieldCountY)
                    return 2;


                if (index0 == FieldCountX && index1 == 0)
                    return 1;

                if (index0 == FieldCountX && index1 == FieldCountY)
                    return 2;


                if (index0 == 0 && index1 > 0 && index1 < FieldCountY)
                {

                    if (fields[index0, index1].PlaceModule == false)
                        return 2;

                    if (fields[index0, index1 - 1].PlaceModule == false)
                        return 1;

                    return 0;
                }

                if (index0 == FieldCountX && index1 > 0 && index1 < FieldCountY)
                {

                    if (fields[index0 - 1, index1].PlaceModule == false)
                        return 2;

                    if (fields[index0 - 1, index1 - 1].PlaceModule == false)
                        return 1;

                    return 0;
                }

                if (index0 > 0 && index0 < FieldCountX && index1 == 0)
                    return 1;

                if (index0 > 0 && index0 < FieldCountX && index1 == FieldCountY)
                    return 2;


                if (fields[index0 - 1, index1].PlaceModule == false
                    && fields[index0, index1].PlaceModule == false)
                    return 2;


                if (fields[index0 - 1, index1 - 1].PlaceModule == false
                    && fields[index0, index1 - 1].PlaceModule == false)
                    return 1;


                return 0;
            }

        }

        /// <summary>
        /// True when some piece of the line lies inside the field's outline, as clipped by
        /// CreateClippedLines.
        /// </summary>
        protected virtual bool GridFieldIntersectsLine(GridIndex sourceIndex, Line2 line)
        {

            Poly2 poly = GetGridFieldPoly(sourceIndex);

            if (poly == null || line == null)
                return false;


            Line2List inside = poly.CreateClippedLines(line, true);
            return inside != null && inside.Count > 0;

        }


        #region Statics...

        /// <summary>
        /// Smallest power of two from 64 upward that is not below len: 9 gives 64, 64 gives 64 and
        /// 100 gives 128.
        /// </summary>
        protected static int GetMaxLen(int len)
        {

            int i = 64;

            while (i < len)
            {
                i *= 2;
            }


            return i;
        }

        private static GridDirHori GetHoriDirection(int index0_0, int index0_1)
        {

            if (index0_1 < index0_0)
                return GridDirHori.Left;

            else if (index0_1 > index0_0)
                return GridDirHori.Right;


            return GridDirHori.None;
        }

        private static GridDirVert GetVertDirection(int index1_0, int index1_1)
        {

            if (index1_1 < index1_0)
                return GridDirVert.Bottom;

            else if (index1_1 > index1_0)
                return GridDirVert.Top;


            return GridDirVert.None;
        }

        #endregion

        #endregion

    }

}
