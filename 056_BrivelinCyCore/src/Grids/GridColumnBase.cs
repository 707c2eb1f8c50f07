using System;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Grids
{
	/// <summary>
	/// A column of a grid: its fields bottom to top and its width.
	/// </summary>
	[Serializable]
	public class GridColumnBase : GridArrayBase
	{
		private double width;

		/// <param name="orientation">the orientation of the column</param>
		/// <param name="grid">the grid element the column belongs to</param>
		/// <param name="index">the index of the column</param>
		/// <param name="width">the width of the column</param>
		public GridColumnBase(GridOrientation orientation, BaseObject grid, int index, double width)
			: base(orientation, grid, index)
		{
			this.width = width;
		}

		/// <summary>
		/// The column holding the field at the place (row index indexX, column index indexY).
		/// </summary>
		public GridColumnBase(GridOrientation orientation, BaseObject grid, int indexX, int indexY)
			: base(orientation, grid, indexY)
		{
		}

		public GridColumnBase(GridColumnBase source)
			: base(source)
		{
			this.width = source.width;
		}

		/// <summary>
		/// The width of the column.
		/// </summary>
		public double Width
		{
			get { return this.width; }
			set { this.width = value; }
		}

		/// <summary>
		/// The left and right edges of the column's fields.
		/// </summary>
		public override Line3List FieldBorders
		{
			get
			{
				Line3List borders = new Line3List();
				foreach (BaseGridField gridField in this.GridFields)
				{
					double left = gridField.Center.x - gridField.Width / 2.0;
					double right = gridField.Center.x + gridField.Width / 2.0;
					double bottom = gridField.Center.y - gridField.Height / 2.0;
					double top = gridField.Center.y + gridField.Height / 2.0;
					borders.Add(new Line3(new Vector3(left, bottom, gridField.Center.z), new Vector3(left, top, gridField.Center.z)));
					borders.Add(new Line3(new Vector3(right, bottom, gridField.Center.z), new Vector3(right, top, gridField.Center.z)));
				}
				return borders;
			}
		}

		public override void CopyValuesFrom(GridArrayBase source)
		{
			base.CopyValuesFrom(source);
			GridColumnBase column = source as GridColumnBase;
			if (column != null)
			{
				this.width = column.width;
			}
		}

		public override object Clone()
		{
			return new GridColumnBase(this);
		}
	}
}
