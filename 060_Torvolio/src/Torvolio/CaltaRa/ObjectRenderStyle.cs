/*
 * Pairs a BaseObject with the line color, hatch, fill style and fill color used to draw it, taken
 * either from explicit arguments or from an ICustom2DRepProvider.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// Holds an object together with the colors and styles used to render it.
	/// </summary>
	internal class ObjectRenderStyle
	{        
		internal ObjectRenderStyle(BaseObject bo, Color drawColor, HatchStyle hatchStyle, FillStyle fillStyle, Color fillColor)
		{
			Bo = bo;
            DrawColor = drawColor;
		    HatchStyle = hatchStyle;
		    FillStyle = fillStyle;
		    FillColor = fillColor;
		}

		/// <summary>
		/// The provider is cast to BaseObject, so an argument that is not a BaseObject throws
		/// InvalidCastException.
		/// </summary>
		internal ObjectRenderStyle(ICustom2DRepProvider bo)
		{
			this.Bo = (BaseObject)bo;
			DrawColor = bo.CustomDrawColor;
		    HatchStyle = bo.CustomHatchStyle;
		    FillStyle = bo.CustomFillStyle;
		    FillColor = bo.CustomFillColor;
		}

		/// <summary>
		/// Leaves Bo null and keeps the defaults: black lines and a yellow backward-diagonal hatch
		/// fill.
		/// </summary>
		public ObjectRenderStyle(){}

		public BaseObject Bo { get; }
	    
		internal Color  DrawColor { get; set; } = Color.Black;
	    internal HatchStyle HatchStyle { get; set; } = HatchStyle.BackwardDiagonal;
	    internal FillStyle FillStyle { get; set; } = FillStyle.Hatch;
		internal Color FillColor { get; set; } = Color.Yellow;
	    public override string ToString()
		{
            // Bo is joined with no separator before the label.
            return Bo + "LineColor: " + DrawColor + ", FillStyle: " + FillStyle + ", HatchStyle: " + HatchStyle + ", FillColor: " + FillColor;
		}   
	}
}
