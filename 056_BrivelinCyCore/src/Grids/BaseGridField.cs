using System;
using System.Runtime.Serialization;

using Torvolio.CyMath;

namespace Torvolio.CyCore.Grids
{
	/// <summary>
	/// A field (cell) of a grid: its size, its centre, its place in the grid (column and row
	/// index) and its state.
	/// </summary>
	[Serializable]
	public abstract class BaseGridField : ISerializable
	{
		private double width;
		private double height;
		private Vector3 center;
		private int indexX;
		private int indexY;
		private FieldState state;

		protected BaseGridField(double width, double height, Vector3 center, int indexX, int indexY)
		{
			this.width = width;
			this.height = height;
			this.center = center != null ? new Vector3(center) : new Vector3();
			this.indexX = indexX;
			this.indexY = indexY;
			this.state = FieldState.StateDefined;
		}

		protected BaseGridField(BaseGridField source)
		{
			this.width = source.width;
			this.height = source.height;
			this.center = new Vector3(source.center);
			this.indexX = source.indexX;
			this.indexY = source.indexY;
			this.state = source.state;
		}

		protected BaseGridField(SerializationInfo info, StreamingContext context)
		{
			this.width = info.GetDouble("Width");
			this.height = info.GetDouble("Height");
			this.center = (Vector3)info.GetValue("Center", typeof(Vector3));
			this.indexX = info.GetInt32("IndexX");
			this.indexY = info.GetInt32("IndexY");
			this.state = (FieldState)info.GetValue("State", typeof(FieldState));
		}

		public double Width
		{
			get { return this.width; }
			set { this.width = value; }
		}

		public double Height
		{
			get { return this.height; }
			set { this.height = value; }
		}

		/// <summary>
		/// The centre of the field (in the grid's coordinates).
		/// </summary>
		public Vector3 Center
		{
			get { return this.center; }
			set { this.center = value; }
		}

		/// <summary>
		/// The index of the field's row.
		/// </summary>
		public int IndexX
		{
			get { return this.indexX; }
		}

		/// <summary>
		/// The index of the field's column.
		/// </summary>
		public int IndexY
		{
			get { return this.indexY; }
		}

		public FieldState State
		{
			get { return this.state; }
			set { this.state = value; }
		}

		/// <summary>
		/// Gives the field its new place in the grid.
		/// </summary>
		public void SetIndices(int indexX, int indexY)
		{
			this.indexX = indexX;
			this.indexY = indexY;
		}

		/// <summary>
		/// Takes size, place, indices and state of the source field.
		/// </summary>
		public virtual void CopyValuesFrom(BaseGridField source)
		{
			if (source == null || source == this)
			{
				return;
			}
			this.width = source.width;
			this.height = source.height;
			this.center = new Vector3(source.center);
			this.indexX = source.indexX;
			this.indexY = source.indexY;
			this.state = source.state;
		}

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("Width", this.width);
			info.AddValue("Height", this.height);
			info.AddValue("Center", this.center);
			info.AddValue("IndexX", this.indexX);
			info.AddValue("IndexY", this.indexY);
			info.AddValue("State", this.state);
		}
	}
}
