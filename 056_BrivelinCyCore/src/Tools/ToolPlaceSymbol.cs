using System;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Places a symbol (<see cref="BSymbol"/>): the symbol hangs at the cursor by the middle of its
	/// outline, and a click inserts a copy of it there.
	/// </summary>
	public class ToolPlaceSymbol : ToolPlaceObject
	{
		public ToolPlaceSymbol(BSymbol symbol, Document doc, BFoil foil, string undoText, ExclusiveMode exclusiveMode)
			: base(symbol, doc, foil, undoText, exclusiveMode)
		{
			Poly3 outline = symbol != null ? symbol.GeometricData as Poly3 : null;
			if (outline != null && outline.Points.Count > 0)
			{
				this.referencePoint = outline.GetCenter();
				this.cursor = new CursorBaseObject(this, symbol, this.referencePoint);
			}
		}

		/// <summary>
		/// The symbol being placed.
		/// </summary>
		public BSymbol Symbol
		{
			get { return this.dragObject as BSymbol; }
		}
	}
}
