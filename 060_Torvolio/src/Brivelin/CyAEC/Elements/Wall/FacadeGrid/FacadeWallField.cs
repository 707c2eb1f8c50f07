/*
 * Represents one field of a facade grid that carries its own one-by-one SimpleGrid. That grid's
 * single row and single column hold the same GridField wrapping this field. The nested grid is
 * rebuilt through SimpleGrid's copy constructor by the copy constructor and by CopyValuesTo, and
 * it is serialized under "grid". Contour lifts the field's 2D surfaces into 3D polygons, and Props
 * carries facade grid settings that are assigned from outside.
 */
using System;
using System.Runtime.Serialization;
using Brivelin.CyCore;
using Brivelin.CyCore.Grids;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CySolid;
using Brivelin.PrilaZo;
using Brivelin.CyVisu.Public;
using Brivelin.CyAEC.Elements.Surfaces;

namespace Brivelin.CyAEC.Elements.Wall.FacadeGrid
{
	[Serializable]
	public class FacadeWallField : GridField, ISurfaceAreaDisplayElement
	{
		public FacadeWallField(double width, double height, Vector3 fieldCenter, double[] distanceX, double[] distanceY, int indexX, int indexY) : base(width, height, fieldCenter, distanceX, distanceY, indexX, indexY)
		{
			grid = new SimpleGrid();
			// The nested row and column take this field's own indices; the row receives indexY as
			// a double.
			grid.Rows.Add(new GridRowBase(GridOrientation.Vertical, null, indexX, (double)indexY));
			grid.Columns.Add(new GridColumnBase(GridOrientation.Horizontal, null, indexX, indexY));
			grid.Rows[0].GridFields.Add(new GridField(this));
			// Row and column share one GridField instance, so the field is reachable from either
			// side of the nested grid.
			grid.Columns[0].GridFields.Add(grid.Rows[0].GridFields[0]);
		}

		protected FacadeWallField(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// The key must match the one written in GetObjectData.
			grid = (SimpleGrid)info.GetValue("grid", typeof(SimpleGrid));
		}

		public FacadeWallField(FacadeWallField source) : base(source)
		{
			grid = new SimpleGrid(source.grid);
		}

		public override void CopyValuesTo(GridField destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this)
			{
				return;
			}
			base.CopyValuesTo(destination);
			// Destinations that are plain GridFields get only the base values, because the cast
			// with as yields null for them.
			FacadeWallField facadeWallField = destination as FacadeWallField;
			if (facadeWallField != null)
			{
				CopyOwnValuesTo(facadeWallField);
			}
		}

		private void CopyOwnValuesTo(FacadeWallField destination)
		{
			destination.grid = new SimpleGrid(this.grid);
		}

		public override void CopyValuesFrom(GridField source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			if (source == this)
			{
				return;
			}
			// Delegates to the source's CopyValuesTo, so the source's override decides what is
			// copied.
			source.CopyValuesTo(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("grid", grid);
			base.GetObjectData(info, context);
		}

		public override object Clone()
		{
			return new FacadeWallField(this);
		}

		/// <summary>
		/// Each read builds a new list, with one Poly3Ex per 2D surface; a field without surfaces
		/// gives an empty list.
		/// </summary>
		public Poly3ExList Contour
		{
			get
			{
				Poly3ExList poly3ExList = new Poly3ExList();
				foreach (Poly2Ex poly2Ex in base.Surfaces)
				{
					poly3ExList.Add(new Poly3Ex(poly2Ex));
				}
				return poly3ExList;
			}
		}

		public FacadeWallGridProperties Props
		{
			get
			{
				return this.props;
			}
			set
			{
				this.props = value;
			}
		}

		public SimpleGrid Grid
		{
			get
			{
				return this.grid;
			}
			set
			{
				this.grid = value;
			}
		}

		private SimpleGrid grid;

		/// <summary>
		/// This field is neither serialized nor set by the copy constructor, so it is null after
		/// loading or cloning until it is assigned again.
		/// </summary>
		private FacadeWallGridProperties props;
	}
}
