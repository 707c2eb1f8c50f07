using System;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// The plane chooser pushed on top of a drawing tool: with onlyHorizontalPlanes only planes
	/// whose normal is +Z are taken (a click on another face is ignored).
	/// </summary>
	public class ToolChoosePlane3D : ToolChoosePlane
	{
		public ToolChoosePlane3D(Document doc, BFoil foil, string undoText, bool onlyHorizontalPlanes)
			: base(doc, foil, undoText)
		{
			this.onlyHorizontal = onlyHorizontalPlanes;
		}
	}
}
