using Torvolio.CyCore;
using Torvolio.CyMath.Geo2D;

namespace Brivelin.PlugIns.PsiTherm.Mesh
{
	/// <summary>
	/// One straight edge of a heat boundary (or heat source) on the outline of the detail, with the
	/// boundary condition the mesh gives the FEM/FVM model along it: the type (1 fixed
	/// temperature, 2 adiabatic, 3 convection), its value (temperature or heat transfer
	/// coefficient) and the surrounding temperature.
	/// </summary>
	public class BoundaryColum
	{
		/// <summary>
		/// The edge.
		/// </summary>
		public Line2 line;

		/// <summary>
		/// Boundary type number (see ConvertPwertToObjects).
		/// </summary>
		public int bcTyp;

		/// <summary>
		/// Value of the condition: the temperature for type 1, the coefficient 1/Rs for type 3.
		/// </summary>
		public double bcValue;

		/// <summary>
		/// Surrounding temperature of a type 3 condition.
		/// </summary>
		public double bcTemp;

		/// <summary>
		/// The boundary or heat source element the edge belongs to.
		/// </summary>
		public BaseObject owner;

		/// <summary>
		/// Number of the boundary section in the heat model; set when the mesh numbers its
		/// boundaries, negative while the edge has none.
		/// </summary>
		public int psiNumber = -1;

		public BoundaryColum(Line2 line, int bcTyp, double bcValue, double bcTemp, BaseObject owner)
		{
			this.line = line;
			this.bcTyp = bcTyp;
			this.bcValue = bcValue;
			this.bcTemp = bcTemp;
			this.owner = owner;
		}
	}
}
