using Torvolio.CyCore;
using Torvolio.CyCore.Tools;

namespace Brivelin.PlugIns.SurfaceEditor.Tools
{
	/// <summary>
	/// The surface tool that takes the plane of a picked face (for the raster tool, with the raster
	/// element inserted on it).
	/// </summary>
	public class ToolSurfacePlane : Tool
	{
		private readonly bool createSurface;

		public ToolSurfacePlane(Document doc, BFoil foil, string undoText, bool createSurface)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable)
		{
			this.createSurface = createSurface;
		}
	}
}
