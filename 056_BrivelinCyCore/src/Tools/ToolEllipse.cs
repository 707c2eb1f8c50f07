using System;
using Torvolio.CyCore.Cursors;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool that takes the points of an ellipse: centre and a corner of its bounding box, two
	/// opposite corners of the box, or centre, end of one axis and a point giving the other axis.
	/// </summary>
	public class ToolEllipse : ToolNPoints
	{
		public enum EllipseType
		{
			CenterPosition,
			CornerToCorner,
			CenterScaleAngle,
			// named by the 2D graphics how tools; each has its own value
			CENTER,
			Diameter2PntsTool,
			DIAMETER
		}

		protected EllipseType ellipseType;
		protected bool diameter;

		public ToolEllipse(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, int numberOfPoints, EllipseType ellipseType, bool diameter)
			: base(doc, foil, undoText, cursor, exclusiveMode, numberOfPoints)
		{
			this.ellipseType = ellipseType;
			this.diameter = diameter;
		}

		public EllipseType Type
		{
			get { return this.ellipseType; }
		}

		/// <summary>
		/// Whether the size is given (and shown) as the axes' full lengths rather than their halves.
		/// </summary>
		public bool Diameter
		{
			get { return this.diameter; }
		}

		/// <summary>
		/// Sets the tool's cursor to a cross wire with a rubber line from the last point.
		/// </summary>
		public virtual void CreateDefaultCursor()
		{
			this.cursor = new CursorStandard(this, CursorStandard.CursorType.RubberLine);
		}
	}
}
