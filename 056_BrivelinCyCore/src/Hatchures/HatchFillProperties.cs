using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyCore.Hatchures
{
	/// <summary>
	/// The fill of an area of the building model (floors, walls in section, terrain): a fill
	/// (colour, hatch, gradient, image) that the model's objects keep and draw their areas with.
	/// </summary>
	[Serializable]
	public class HatchFillProperties : FillProperties
	{
		public static new readonly HatchFillProperties Empty = new HatchFillProperties();
		public static readonly HatchFillProperties Default = new HatchFillProperties(FillStyle.Solid, Color.White);
		public static readonly HatchFillProperties DefaultHatch = new HatchFillProperties(FillStyle.Hatch, Color.Black);
		public static readonly HatchFillProperties DefaultBlack = new HatchFillProperties(FillStyle.Solid, Color.Black);

		public HatchFillProperties()
			: base()
		{
		}

		public HatchFillProperties(FillStyle fillStyle, Color fillColor)
			: base(fillStyle, fillColor)
		{
		}

		public HatchFillProperties(FillStyle fillStyle, Color fillColor, HatchStyle hatchStyle)
			: base(fillStyle, fillColor, hatchStyle)
		{
		}

		public HatchFillProperties(FillProperties fillProps)
			: base(fillProps)
		{
		}

		protected HatchFillProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			return new HatchFillProperties(this);
		}
	}
}
