using System;

namespace Torvolio.CyGUI.Drawing
{
	/// <summary>
	/// The GDI line style of a pen style drawn as a DIN line: its dash and gap element.
	/// </summary>
	[Serializable()]
	public class GDILineStyle : ICloneable
	{
		private readonly PenStyle penStyle;
		private readonly DINLineElement lineElement;

		public GDILineStyle(PenStyle penStyle, DINLineElement lineElement)
		{
			this.penStyle = penStyle;
			this.lineElement = lineElement;
		}

		public PenStyle PenStyle
		{
			get { return penStyle; }
		}

		public DINLineElement LineElement
		{
			get { return lineElement; }
		}

		public object Clone()
		{
			return new GDILineStyle(penStyle, (DINLineElement)lineElement.Clone());
		}
	}
}
