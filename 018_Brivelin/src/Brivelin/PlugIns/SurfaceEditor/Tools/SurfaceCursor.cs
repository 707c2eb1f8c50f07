using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;

namespace Brivelin.PlugIns.SurfaceEditor.Tools
{
	/// <summary>
	/// The cursor of the surface rectangle tool: the cross wire with the rubber rectangle from the
	/// first point.
	/// </summary>
	public class SurfaceCursor : CursorStandard
	{
		public SurfaceCursor(Tool tool)
			: base(tool, CursorType.Rectangle)
		{
		}
	}
}
