using System;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.CyMath.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Grids
{
	/// <summary>
	/// A field of a grid element (facade, grid array): besides size and place, the distances to
	/// its neighbours (left/right, bottom/top), its gross width, the surfaces left of it by
	/// openings, its material, its texture cut from the grid's picture and the scene node showing it.
	/// </summary>
	[Serializable]
	public class GridField : BaseGridField, ICloneable
	{
		private double[] distanceX;
		private double[] distanceY;
		private double grossWidth;
		private double grossHeight;
		private Poly2ExList surfaces;
		private int materialId;
		private bool ignoreOpenings;
		[NonSerialized]
		private Bitmap fieldTexture;
		[NonSerialized]
		private ISceneNode visuObject;

		/// <param name="width">width of the field</param>
		/// <param name="height">height of the field</param>
		/// <param name="fieldCenter">centre of the field</param>
		/// <param name="distanceX">distances to the neighbours in the row (left, right)</param>
		/// <param name="distanceY">distances to the neighbours in the column (bottom, top)</param>
		/// <param name="indexX">row index</param>
		/// <param name="indexY">column index</param>
		public GridField(double width, double height, Vector3 fieldCenter, double[] distanceX, double[] distanceY, int indexX, int indexY)
			: base(width, height, fieldCenter, indexX, indexY)
		{
			this.distanceX = CopyDistances(distanceX);
			this.distanceY = CopyDistances(distanceY);
			this.grossWidth = width;
			this.grossHeight = height;
			this.surfaces = new Poly2ExList();
		}

		public GridField(GridField source)
			: base(source)
		{
			this.distanceX = CopyDistances(source.distanceX);
			this.distanceY = CopyDistances(source.distanceY);
			this.grossWidth = source.grossWidth;
			this.grossHeight = source.grossHeight;
			this.surfaces = new Poly2ExList();
			foreach (Poly2Ex surface in source.surfaces)
			{
				this.surfaces.Add(new Poly2Ex(surface));
			}
			this.materialId = source.materialId;
			this.ignoreOpenings = source.ignoreOpenings;
			this.fieldTexture = source.fieldTexture;
		}

		protected GridField(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.distanceX = (double[])info.GetValue("DistanceX", typeof(double[]));
			this.distanceY = (double[])info.GetValue("DistanceY", typeof(double[]));
			this.grossWidth = info.GetDouble("GrossWidth");
			this.grossHeight = info.GetDouble("GrossHeight");
			this.surfaces = (Poly2ExList)info.GetValue("Surfaces", typeof(Poly2ExList)) ?? new Poly2ExList();
			this.materialId = info.GetInt32("MaterialId");
			this.ignoreOpenings = info.GetBoolean("IgnoreOpenings");
		}

		private static double[] CopyDistances(double[] distances)
		{
			double[] copy = new double[2];
			if (distances != null)
			{
				for (int i = 0; i < copy.Length && i < distances.Length; i++)
				{
					copy[i] = distances[i];
				}
			}
			return copy;
		}

		/// <summary>
		/// The distances to the neighbours in the row: [0] left, [1] right.
		/// </summary>
		public double[] DistanceX
		{
			get { return this.distanceX; }
		}

		/// <summary>
		/// The distances to the neighbours in the column: [0] bottom, [1] top.
		/// </summary>
		public double[] DistanceY
		{
			get { return this.distanceY; }
		}

		/// <summary>
		/// The width of the field with its distances.
		/// </summary>
		public double GrossWidth
		{
			get { return this.grossWidth; }
			set { this.grossWidth = value; }
		}

		/// <summary>
		/// The height of the field with its distances.
		/// </summary>
		public double GrossHeight
		{
			get { return this.grossHeight; }
			set { this.grossHeight = value; }
		}

		/// <summary>
		/// The surfaces of the field that openings leave.
		/// </summary>
		public Poly2ExList Surfaces
		{
			get { return this.surfaces; }
		}

		/// <summary>
		/// The largest of the surfaces that openings leave; without surfaces the field's own
		/// rectangle (Width by Height around Center, in the grid's xy plane).
		/// </summary>
		public Poly2Ex MainSurface
		{
			get
			{
				Poly2Ex main = null;
				foreach (Poly2Ex surface in this.surfaces)
				{
					if (main == null || surface.Area > main.Area)
					{
						main = surface;
					}
				}
				if (main != null)
				{
					return main;
				}
				Poly2 rect = new Poly2(4, true);
				rect.Points.Add(new Vector2(Center.x - 0.5 * Width, Center.y - 0.5 * Height));
				rect.Points.Add(new Vector2(Center.x + 0.5 * Width, Center.y - 0.5 * Height));
				rect.Points.Add(new Vector2(Center.x + 0.5 * Width, Center.y + 0.5 * Height));
				rect.Points.Add(new Vector2(Center.x - 0.5 * Width, Center.y + 0.5 * Height));
				return new Poly2Ex(rect);
			}
		}

		/// <summary>
		/// The index of the field's material in the grid's materials.
		/// </summary>
		public int MaterialId
		{
			get { return this.materialId; }
			set { this.materialId = value; }
		}

		/// <summary>
		/// Whether openings are not cut out of the field.
		/// </summary>
		public bool IgnoreOpenings
		{
			get { return this.ignoreOpenings; }
			set { this.ignoreOpenings = value; }
		}

		/// <summary>
		/// The part of the grid's picture shown on the field.
		/// </summary>
		public Bitmap FieldTexture
		{
			get { return this.fieldTexture; }
			set { this.fieldTexture = value; }
		}

		/// <summary>
		/// The scene node showing the field.
		/// </summary>
		public ISceneNode VisuObject
		{
			get { return this.visuObject; }
			set { this.visuObject = value; }
		}

		/// <summary>
		/// Gives the field its new size and the distances to its neighbours: those of its row
		/// (bottom, top) and of its column (left, right).
		/// </summary>
		public void UpdateFieldPoly(double width, double height, double[] rowDistances, double[] columnDistances)
		{
			this.Width = width;
			this.Height = height;
			this.distanceY = CopyDistances(rowDistances);
			this.distanceX = CopyDistances(columnDistances);
		}

		/// <summary>
		/// Copies the values of this field to the destination.
		/// </summary>
		public virtual void CopyValuesTo(GridField destination)
		{
			if (destination == null || destination == this)
			{
				return;
			}
			destination.Width = this.Width;
			destination.Height = this.Height;
			destination.Center = new Vector3(this.Center);
			destination.SetIndices(this.IndexX, this.IndexY);
			destination.State = this.State;
			destination.distanceX = CopyDistances(this.distanceX);
			destination.distanceY = CopyDistances(this.distanceY);
			destination.grossWidth = this.grossWidth;
			destination.grossHeight = this.grossHeight;
			destination.surfaces = new Poly2ExList();
			foreach (Poly2Ex surface in this.surfaces)
			{
				destination.surfaces.Add(new Poly2Ex(surface));
			}
			destination.materialId = this.materialId;
			destination.ignoreOpenings = this.ignoreOpenings;
			destination.fieldTexture = this.fieldTexture;
		}

		/// <summary>
		/// A copy of the field (its copy constructor); subclasses return their own kind.
		/// </summary>
		public virtual object Clone()
		{
			return new GridField(this);
		}

		/// <summary>
		/// Copies the values of the source to this field.
		/// </summary>
		public virtual void CopyValuesFrom(GridField source)
		{
			if (source != null)
			{
				source.CopyValuesTo(this);
			}
		}

		/// <summary>
		/// A GridField source gives all its values, any other field its size, place and state.
		/// </summary>
		public override void CopyValuesFrom(BaseGridField source)
		{
			GridField field = source as GridField;
			if (field != null)
			{
				this.CopyValuesFrom(field);
				return;
			}
			base.CopyValuesFrom(source);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("DistanceX", this.distanceX);
			info.AddValue("DistanceY", this.distanceY);
			info.AddValue("GrossWidth", this.grossWidth);
			info.AddValue("GrossHeight", this.grossHeight);
			info.AddValue("Surfaces", this.surfaces);
			info.AddValue("MaterialId", this.materialId);
			info.AddValue("IgnoreOpenings", this.ignoreOpenings);
		}
	}
}
