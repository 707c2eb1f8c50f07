using A;
using Torvolio.CyCore;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

namespace Brivelin.PlugIns.PsiTherm.Calculation
{
	/// <summary>
	/// One material area of the detail as the mesh sees it: the area's outline polygons, its
	/// material properties and the element it comes from. It is meshed as a region of the mesh.
	/// </summary>
	internal class FiniteElementMaterial : ForeignRegion
	{
		public FiniteElementMaterial(SuperElementBaseProperties superProps, Poly2ExList contours, BaseObject owner, LR mesh)
			: base(superProps, contours, owner, mesh)
		{
		}

		/// <summary>
		/// A material area whose outer outline differs from its contours (module sub-areas).
		/// </summary>
		public FiniteElementMaterial(SuperElementBaseProperties superProps, Poly2ExList contours, Poly2Ex outerContour, BaseObject owner, LR mesh)
			: base(superProps, contours, outerContour, owner, mesh)
		{
		}

		/// <summary>
		/// The material properties of the area.
		/// </summary>
		public SuperElementBaseProperties SuperProps
		{
			get { return SuperElement; }
		}
	}
}
