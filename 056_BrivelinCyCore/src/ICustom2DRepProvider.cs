using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object whose plan representation can be drawn in colours and fills of its own choice
	/// (set per foil by the user) instead of the ones its properties give.
	/// </summary>
	public interface ICustom2DRepProvider
	{
		/// <summary>whether the object can be drawn in custom colours at all</summary>
		bool AllowDrawCustom { get; }

		/// <summary>whether the object is drawn in its custom colours</summary>
		bool DrawCustom { get; set; }

		/// <summary>the custom line colour</summary>
		Color CustomDrawColor { get; set; }

		/// <summary>the custom fill colour</summary>
		Color CustomFillColor { get; set; }

		/// <summary>the custom fill style</summary>
		FillStyle CustomFillStyle { get; set; }

		/// <summary>the custom hatch</summary>
		HatchStyle CustomHatchStyle { get; set; }

		/// <summary>the fills the object has without custom drawing</summary>
		List<HatchFillProperties> OrigFillProps { get; }

		/// <summary>the lines the object has without custom drawing</summary>
		LineProperties OrigLineProps { get; }
	}
}
