using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// The properties of a 2D line object (<see cref="BaseLine"/>, <see cref="BaseMultiLines"/>...):
	/// its line style, its length (filled from the geometry before the dialog shows it) and the
	/// height of a deviation (insulation) line.
	/// </summary>
	[Serializable]
	public class Line2DProperties : BaseProperties
	{
		private LineProperties lineProps;
		private double length;
		private double deviationHeight;

		public Line2DProperties(Type baseObjectType)
			: this(baseObjectType, 0)
		{
		}

		public Line2DProperties(Type baseObjectType, int subType)
			: this(baseObjectType, subType, new LineProperties())
		{
		}

		/// <summary>
		/// The line properties are copied; the caller's object is not held.
		/// </summary>
		public Line2DProperties(Type baseObjectType, int subType, LineProperties lineProps)
			: base(baseObjectType, subType)
		{
			this.lineProps = lineProps != null ? new LineProperties(lineProps) : new LineProperties();
			this.length = 0.0;
			this.deviationHeight = 0.0;
		}

		public Line2DProperties(Line2DProperties source)
			: base(source)
		{
			this.lineProps = new LineProperties(source.lineProps);
			this.length = source.length;
			this.deviationHeight = source.deviationHeight;
		}

		protected Line2DProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
			this.length = info.GetDouble("Length");
			this.deviationHeight = info.GetDouble("DeviationHeight");
		}

		/// <summary>
		/// The style, width and colour of the line.
		/// </summary>
		public LineProperties LineProps
		{
			get { return this.lineProps; }
			set { this.lineProps = value ?? new LineProperties(); }
		}

		/// <summary>
		/// The length of the line; zero means "not entered" when the data is applied.
		/// </summary>
		public double Length
		{
			get { return this.length; }
			set { this.length = value; }
		}

		/// <summary>
		/// The height (width across the line) of a deviation line's pattern.
		/// </summary>
		public double DeviationHeight
		{
			get { return this.deviationHeight; }
			set { this.deviationHeight = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			base.CopyValuesTo(destination);
			Line2DProperties target = destination as Line2DProperties;
			if (target != null && target != this)
			{
				target.lineProps = new LineProperties(this.lineProps);
				target.length = this.length;
				target.deviationHeight = this.deviationHeight;
			}
		}

		public override object Clone()
		{
			return new Line2DProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("LineProps", this.lineProps);
			info.AddValue("Length", this.length);
			info.AddValue("DeviationHeight", this.deviationHeight);
		}
	}
}
