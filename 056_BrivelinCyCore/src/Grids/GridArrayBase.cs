using System;
using System.Collections.Generic;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Grids
{
	/// <summary>
	/// A row or column of a grid: its fields in order, its index in the grid, its two border
	/// lines (bottom/top for a row, left/right for a column) and the object (grid element) it
	/// belongs to.
	/// </summary>
	[Serializable]
	public abstract class GridArrayBase : ICloneable
	{
		private readonly GridOrientation orientation;
		private int index;
		private List<BaseGridField> gridFields = new List<BaseGridField>();
		private Line3[] borderLines = new Line3[2];
		[NonSerialized]
		private BaseObject parent;

		protected GridArrayBase(GridOrientation orientation, BaseObject parent, int index)
		{
			this.orientation = orientation;
			this.parent = parent;
			this.index = index;
		}

		/// <summary>
		/// Copies the source with copies of its fields and border lines; the copy belongs to the
		/// same object until its owner sets <see cref="Parent"/>.
		/// </summary>
		protected GridArrayBase(GridArrayBase source)
		{
			this.orientation = source.orientation;
			this.parent = source.parent;
			this.CopyValuesFrom(source);
		}

		public GridOrientation Orientation
		{
			get { return this.orientation; }
		}

		/// <summary>
		/// The index of the row (column) in the grid.
		/// </summary>
		public int Index
		{
			get { return this.index; }
			set { this.index = value; }
		}

		/// <summary>
		/// The fields in order (left to right, bottom to top).
		/// </summary>
		public List<BaseGridField> GridFields
		{
			get { return this.gridFields; }
		}

		/// <summary>
		/// The two border lines: bottom and top of a row, left and right of a column (null until
		/// the grid is laid out).
		/// </summary>
		public Line3[] BorderLines
		{
			get { return this.borderLines; }
		}

		/// <summary>
		/// The object the row (column) belongs to.
		/// </summary>
		public BaseObject Parent
		{
			get { return this.parent; }
			set { this.parent = value; }
		}

		/// <summary>
		/// The borders of the fields along the row (column), where profiles are placed.
		/// </summary>
		public abstract Line3List FieldBorders { get; }

		/// <summary>
		/// Takes the index, copies of the fields and the border lines of the source.
		/// </summary>
		public virtual void CopyValuesFrom(GridArrayBase source)
		{
			if (source == null || source == this)
			{
				return;
			}
			this.index = source.index;
			this.gridFields = new List<BaseGridField>(source.gridFields.Count);
			foreach (BaseGridField field in source.gridFields)
			{
				this.gridFields.Add(CopyField(field));
			}
			this.borderLines = new Line3[source.borderLines.Length];
			for (int i = 0; i < source.borderLines.Length; i++)
			{
				this.borderLines[i] = source.borderLines[i] != null ? (Line3)source.borderLines[i].Clone() : null;
			}
		}

		public abstract object Clone();

		/// <summary>
		/// A copy of the field made by the copy constructor of its class (taking its own class or
		/// GridField); fields without one are shared.
		/// </summary>
		private static BaseGridField CopyField(BaseGridField field)
		{
			GridField gridField = field as GridField;
			if (gridField == null)
			{
				return field;
			}
			Type type = gridField.GetType();
			System.Reflection.ConstructorInfo ctor = type.GetConstructor(new Type[] { type }) ?? type.GetConstructor(new Type[] { typeof(GridField) });
			return ctor != null ? (BaseGridField)ctor.Invoke(new object[] { gridField }) : new GridField(gridField);
		}
	}
}
