using Torvolio.CyMath.Geo2D;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// A tool that places a cross section; CursorCrossSection previews its outline.
	/// </summary>
	public interface IToolCrossSection
	{
		/// <summary>
		/// The outline of the cross section around its insertion point (view coordinates).
		/// </summary>
		Poly2 GetCrossSectionPoly();
	}
}
