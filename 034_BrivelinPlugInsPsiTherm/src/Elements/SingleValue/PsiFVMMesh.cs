using Brivelin.PlugIns.PsiTherm.Calculation;

namespace Brivelin.PlugIns.PsiTherm.Elements.SingleValue
{
	/// <summary>
	/// The mesh of a detail that is calculated by finite volumes instead of finite elements.
	/// </summary>
	internal class PsiFVMMesh : FemMesh2D
	{
		public PsiFVMMesh(PsiDetailElement element)
			: base(element)
		{
		}
	}
}
