using System;

namespace Torvolio.CyCore.Cursors
{
	/// <summary>
	/// What a cursor draws in 3D views.
	/// </summary>
	[Flags]
	public enum CursorDrawingFlags
	{
		None = 0,
		DrawCursor3D = 1 << 0,
		DrawCrosswire3D = 1 << 1,
		FillFaces3D = 1 << 2,
		// named by the solar plants' grid cursor, its own
		Nothing = 1 << 3,
		// named by the cursors of the parts, each its own (a cursor draws them by default, Cursor.drawingFlagsAll)
		Cursor = 1 << 4,
		Crosswire = 1 << 5,
		CrosswireCursor = 1 << 6,
		DrawCrosswireCursor = 1 << 7,
		Default = 1 << 8,
		LabelCenter = 1 << 9,
	}
}
