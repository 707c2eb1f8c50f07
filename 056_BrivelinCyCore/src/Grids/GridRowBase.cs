using System;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Grids
{
	/// <summary>
	/// A row of a grid: its fields left to right and its height.
	/// </summary>
	[Serializable]
	public class GridRowBase : GridArrayBase
	{
		private double height;

		/// <param name="orientation">the orientation of the row</param>
		/// <param name="grid">the grid element the row belongs to</param>
		/// <param name="index">the index of the row</param>
		/// <param name="height">the height of the row</param>
		public GridRowBase(GridOrientation orientation, BaseObject grid, int index, double height)
			: base(orientation, grid, index)
		{
			this.height = height;
		}

		/// <summary>
		/// The row holding the field at the place (row index indexX, column index indexY).
		/// </summary>
		public GridRowBase(GridOrientation orientation, BaseObject grid, int indexX, int indexY)
			: base(orientation, grid, indexX)
		{
		}

		public GridRowBase(GridRowBase source)
			: base(source)
		{
			this.height = source.height;
		}

		/// <summary>
		/// The height of the row.
		/// </summary>
		public double Height
		{
			get { return this.height; }
			set { this.height = value; }
		}

		/// <summary>
		/// The bottom and top edges of the row's fields.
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
					borders.Add(new Line3(new Vector3(left, bottom, gridField.Center.z), new Vector3(right, bottom, gridField.Center.z)));
					borders.Add(new Line3(new Vector3(left, top, gridField.Center.z), new Vector3(right, top, gridField.Center.z)));
				}
				return borders;
			}
		}

		public override void CopyValuesFrom(GridArrayBase source)
		{
			base.CopyValuesFrom(source);
			GridRowBase row = source as GridRowBase;
			if (row != null)
			{
				this.height = row.height;
			}
		}

		public override object Clone()
		{
			return new GridRowBase(this);
		}
	}
}
