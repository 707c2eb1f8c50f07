using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Grids;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Elements.Surfaces;

namespace Torvolio.CaltaRa.Elements.Wall.FacadeGrid
{
    /// <summary>
    ///Class for grid fields of Facades.
    /// </summary>
    [Serializable]
    public class FacadeWallField : GridField, ISurfaceAreaDisplayElement
    {
        /// <summary>
        /// A one-row, one-column grid that holds this field alone as its only cell.
        /// </summary>
        private SimpleGrid _grid;
        private FacadeWallGridProperties _props;

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallField"/> class.
        /// </summary>
        /// <param name="width">Width of the field.</param>
        /// <param name="height">Height of the field.</param>
        /// <param name="fieldCenter">Center of the field.</param>
        /// <param name="distanceX">Distances between centers of fields in a row.</param>
        /// <param name="distanceY">Distances between centers of fields in a column.</param>
        /// <param name="indexX">X index in the field array.</param>
        /// <param name="indexY">Y index in the field array.</param>
        public FacadeWallField(double width, double height, Vector3 fieldCenter, double[] distanceX, double[] distanceY, int indexX, int indexY)
            : base(width, height, fieldCenter, distanceX, distanceY, indexX, indexY)
        {
            _grid = new SimpleGrid();
            _grid.Rows.Add(new GridRowBase(GridOrientation.Horizontal, null, indexX, indexY));
            _grid.Columns.Add(new GridColumnBase(GridOrientation.Vertical, null, indexX, indexY));

            // The row and the column share the same GridField instance.
            _grid.Rows[0].GridFields.Add(new GridField(this));
            _grid.Columns[0].GridFields.Add(_grid.Rows[0].GridFields[0]);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallField"/> class.
        /// </summary>
        /// <param name="info">The info.</param>
        /// <param name="context">The context.</param>
        protected FacadeWallField(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // Reads the entry named "grid", which GetObjectData writes under the same key.
            _grid = (SimpleGrid)info.GetValue("grid", typeof(SimpleGrid));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallField"/> class.
        /// </summary>
        /// <param name="source">The source.</param>
        public FacadeWallField(FacadeWallField source) : base(source)
        {
            // Deep-copies the grid so the copy and the source do not share grid state.
            _grid = new SimpleGrid(source._grid);
        }

        #endregion

        /// <summary>
        /// Copies the values of this field to the given destination field.
        /// </summary>
        /// <param name="destination">The destination.</param>
        public override void CopyValuesTo(GridField destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;

            base.CopyValuesTo(destination);

            var field = destination as FacadeWallField;
            if (field != null)
                CopyValuesToFacadeWallField(field);
        }

        private void CopyValuesToFacadeWallField(FacadeWallField destination)
        {
            // Gives the destination its own copy of the grid rather than a shared reference.
            destination._grid = new SimpleGrid(_grid);
        }

        /// <summary>
        /// Copies the values of the given field to this field.
        /// </summary>
        /// <param name="source">The source.</param>
        public override void CopyValuesFrom(GridField source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            if (source == this)
                return;

            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Populates a <see cref="T:System.Runtime.Serialization.SerializationInfo"/> with the data needed to serialize the target object.
        /// </summary>
        /// <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo"/> to populate with data.</param>
        /// <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext"/>) for this serialization.</param>
        /// <exception cref="T:System.Security.SecurityException">
        /// The caller does not have the required permission.
        /// </exception>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("grid", _grid);
            base.GetObjectData(info, context);
        }

        /// <summary>
        /// Clones this field.
        /// </summary>
        /// <returns>The clone.</returns>
        public override object Clone()
        {
            return new FacadeWallField(this);
        }

        /// <summary>
        /// Gets the contour of the field.
        /// </summary>
        /// <value>The contour.</value>
        public Poly3ExList Contour
        {
            // Returns new copies of the surfaces, so editing the result leaves the field
            // unchanged.
            get
            {
                var list = new Poly3ExList();
                foreach (var cPoly in Surfaces)
                {
                    list.Add(new Poly3Ex(cPoly));
                }
                return list;
            }
        }

        /// <summary>
        /// Gets or sets the facade properties.
        /// </summary>
        /// <value>The facade properties.</value>
        public FacadeWallGridProperties Props
        {
            // Set by the owner; the constructors leave it null.
            get { return _props; }
            set { _props = value; }
        }

        /// <summary>
        /// Gets or sets the grid.
        /// </summary>
        /// <value>The grid.</value>
        public SimpleGrid Grid
        {
            get { return _grid; }
            set { _grid = value; }
        }
    }
}
