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
	public class Point2DProperties : BaseProperties
	{
		private MarkerProperties markerProps;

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
		}

		protected Point2DProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.markerProps = (MarkerProperties)info.GetValue("MarkerProps", typeof(MarkerProperties));
		}

		public MarkerProperties MarkerProps
		{
			get { return this.markerProps; }
			set { this.markerProps = value ?? new MarkerProperties(); }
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
			}
		}

		public override object Clone()
		{
			return new Point2DProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("MarkerProps", this.markerProps);
		}
	}
}
