using System;
using Torvolio.CyCore.Cursors;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool that takes the three points of an arc (of a circle or an ellipse); its cursor
	/// (<see cref="CursorArc"/>) shows the arc while the points are taken.
	/// </summary>
	public class ToolArc : ToolNPoints
	{
		public enum ArcType
		{
			/// <summary>Two points of a diameter, then the end of the arc.</summary>
			ThreePoints,
			/// <summary>Centre, start point (radius), then the end direction.</summary>
			ThreePointsRadius,
			/// <summary>Two points of a diameter (centre between them), then the end direction.</summary>
			ThreePointsDiameter,
			// named by the 2D graphics arc tool and its how tools; each has its own value
			Arc3P,
			ArcCenterStartPoints,
			Sector,
			OUTER_AND_ONE,
			START_START_RADIUS,
			START_END_ANGLE
		}

		protected ArcType arcType;
		protected bool arcCircle;

		public ToolArc(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, int numberOfPoints, ArcType arcType, bool arcCircle)
			: base(doc, foil, undoText, cursor, exclusiveMode, numberOfPoints)
		{
			this.arcType = arcType;
			this.arcCircle = arcCircle;
		}

		public ArcType Type
		{
			get { return this.arcType; }
		}

		/// <summary>
		/// True for an arc of a circle, false for an arc of an ellipse.
		/// </summary>
		public bool ArcCircle
		{
			get { return this.arcCircle; }
		}

		/// <summary>
		/// Sets the tool's cursor to the arc preview.
		/// </summary>
		public virtual void CreateDefaultCursor()
		{
			this.cursor = new CursorArc(this);
		}
	}
}
