using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Brivelin.PlugIns.SurfaceEditor.Tools
{
	/// <summary>
	/// Started above a surface tool: the first point sets the distance of the surface's plane, the
	/// plane of the working plane's direction through that point. The plane goes to the surface tool
	/// below as <see cref="ToolSurfaceGroup.Data"/>.
	/// </summary>
	public class ToolDistance : Tool
	{
		public ToolDistance(Document doc, BFoil foil, string undoText)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable)
		{
			this.cursor = new CursorStandard(this, CursorStandard.CursorType.CrossWire);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Vector3 normal = this.foil.WorkingPlane.Normal;
			this.resultingObject = new ToolSurfaceGroup.Data(new Plane(new Vector3(normal), new Vector3(point)), null);
			return Result.Object;
		}
	}
}
