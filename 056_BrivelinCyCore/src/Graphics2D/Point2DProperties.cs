using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// The properties of a 2D point (<see cref="BasePoint"/>): the marker it is drawn with.
	/// </summary>
	[Serializable]
	public class Point2DProperties : BaseProperties, ICyDialogPageProvider
	{
		private MarkerProperties markerProps;
		private PointDrawingType drawingType = PointDrawingType.CrossMark;
		private double diameter = 0.1;

		public Point2DProperties(Type baseObjectType, int subType)
			: this(baseObjectType, subType, new MarkerProperties())
		{
		}

		/// <summary>
		/// The marker properties are copied; the caller's object is not held.
		/// </summary>
		public Point2DProperties(Type baseObjectType, int subType, MarkerProperties markerProps)
			: base(baseObjectType, subType)
		{
			this.markerProps = markerProps != null ? new MarkerProperties(markerProps) : new MarkerProperties();
		}

		public Point2DProperties(Point2DProperties source)
			: base(source)
		{
			this.markerProps = new MarkerProperties(source.markerProps);
			this.drawingType = source.drawingType;
			this.diameter = source.diameter;
		}

		protected Point2DProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.markerProps = (MarkerProperties)info.GetValue("MarkerProps", typeof(MarkerProperties));
			this.drawingType = (PointDrawingType)info.GetValue("DrawingType", typeof(PointDrawingType));
			this.diameter = info.GetDouble("Diameter");
		}

		public MarkerProperties MarkerProps
		{
			get { return this.markerProps; }
			set { this.markerProps = value ?? new MarkerProperties(); }
		}

		/// <summary>
		/// Whether the point is marked with a cross or with a dot.
		/// </summary>
		public PointDrawingType DrawingType
		{
			get { return this.drawingType; }
			set { this.drawingType = value; }
		}

		/// <summary>
		/// The size of the mark (the cross's width or the dot's diameter).
		/// </summary>
		public double Diameter
		{
			get { return this.diameter; }
			set { this.diameter = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			base.CopyValuesTo(destination);
			Point2DProperties target = destination as Point2DProperties;
			if (target != null && target != this)
			{
				target.markerProps = new MarkerProperties(this.markerProps);
				target.drawingType = this.drawingType;
				target.diameter = this.diameter;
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
			return new Point2DProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("MarkerProps", this.markerProps);
			info.AddValue("DrawingType", this.drawingType);
			info.AddValue("Diameter", this.diameter);
		}
	}
}
