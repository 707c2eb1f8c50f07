using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// The properties of a filled 2D object (polygon, rectangle, circle...): the kind of shape, its
	/// outline and its fill, and its width, height and angle (filled from the geometry before the
	/// dialog shows them; the object resizes and turns itself to the applied values).
	/// </summary>
	[Serializable]
	public class Filled2DProperties : BaseProperties, ICyDialogPageProvider
	{
		private Filled2DType filled2DType;
		private LineProperties lineProps;
		private FillProperties fillProps;
		private double width;
		private double height;
		private double angle;
		private int numSegments = Torvolio.CyMath.Geo3D.Ellipse3.DefaultSegments;
		private bool withScaling = true;

		public Filled2DProperties(Type baseObjectType, int subType, Filled2DType filled2DType)
			: this(baseObjectType, subType, filled2DType, new LineProperties(), new FillProperties())
		{
		}

		/// <summary>
		/// The line and fill properties are copied; the caller's objects are not held.
		/// </summary>
		public Filled2DProperties(Type baseObjectType, int subType, Filled2DType filled2DType,
			LineProperties lineProps, FillProperties fillProps)
			: base(baseObjectType, subType)
		{
			this.filled2DType = filled2DType;
			this.lineProps = lineProps != null ? new LineProperties(lineProps) : new LineProperties();
			this.fillProps = fillProps != null ? new FillProperties(fillProps) : new FillProperties();
		}

		public Filled2DProperties(Filled2DProperties source)
			: base(source)
		{
			this.filled2DType = source.filled2DType;
			this.lineProps = new LineProperties(source.lineProps);
			this.fillProps = new FillProperties(source.fillProps);
			this.width = source.width;
			this.height = source.height;
			this.angle = source.angle;
			this.numSegments = source.numSegments;
			this.withScaling = source.withScaling;
		}

		protected Filled2DProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.filled2DType = (Filled2DType)info.GetValue("Filled2DType", typeof(Filled2DType));
			this.lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
			this.fillProps = (FillProperties)info.GetValue("FillProps", typeof(FillProperties));
			this.width = info.GetDouble("Width");
			this.height = info.GetDouble("Height");
			this.angle = info.GetDouble("Angle");
			this.numSegments = info.GetInt32("NumSegments");
		}

		/// <summary>
		/// Whether the shape is scaled with the view scale, like SymbolProperties.WithScaling; not stored.
		/// </summary>
		public bool WithScaling
		{
			get { return this.withScaling; }
			set { this.withScaling = value; }
		}

		public Filled2DType Filled2DType
		{
			get { return this.filled2DType; }
			set { this.filled2DType = value; }
		}

		/// <summary>
		/// The outline of the shape.
		/// </summary>
		public LineProperties LineProps
		{
			get { return this.lineProps; }
			set { this.lineProps = value ?? new LineProperties(); }
		}

		/// <summary>
		/// The fill of the shape.
		/// </summary>
		public FillProperties FillProps
		{
			get { return this.fillProps; }
			set { this.fillProps = value ?? new FillProperties(); }
		}

		/// <summary>
		/// The width of the shape; zero leaves the width alone when the data is applied.
		/// </summary>
		public double Width
		{
			get { return this.width; }
			set { this.width = value; }
		}

		/// <summary>
		/// The height of the shape; zero leaves the height alone when the data is applied.
		/// </summary>
		public double Height
		{
			get { return this.height; }
			set { this.height = value; }
		}

		/// <summary>
		/// The angle of the shape (radians).
		/// </summary>
		public double Angle
		{
			get { return this.angle; }
			set { this.angle = value; }
		}

		/// <summary>
		/// The number of segments a full turn of a round shape (circle, ellipse, pie) is drawn
		/// with.
		/// </summary>
		public int NumSegments
		{
			get { return this.numSegments; }
			set { this.numSegments = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			base.CopyValuesTo(destination);
			Filled2DProperties target = destination as Filled2DProperties;
			if (target != null && target != this)
			{
				target.filled2DType = this.filled2DType;
				this.lineProps.CopyValuesTo(target.lineProps);
				this.fillProps.CopyValuesTo(target.fillProps);
				target.width = this.width;
				target.height = this.height;
				target.angle = this.angle;
				target.numSegments = this.numSegments;
			}
		}

		/// <summary>
		/// The page of the 2D graphics plug-in that shows these properties.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			return this.FireDialogPages(args);
		}

		public override object Clone()
		{
			return new Filled2DProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Filled2DType", this.filled2DType);
			info.AddValue("LineProps", this.lineProps);
			info.AddValue("FillProps", this.fillProps);
			info.AddValue("Width", this.width);
			info.AddValue("Height", this.height);
			info.AddValue("Angle", this.angle);
			info.AddValue("NumSegments", this.numSegments);
		}
	}
}
