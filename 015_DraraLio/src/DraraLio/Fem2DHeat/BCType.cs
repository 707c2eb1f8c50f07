namespace DraraLio.Fem2DHeat
{
	/// <summary>
	/// Kinds of boundary segments of the 2D model (the type number given to ExternStep004_SetBoundary).
	/// </summary>
	public static class BCType
	{
		/// <summary>
		/// Surrounding temperature with a surface resistance.
		/// </summary>
		public const int Temperature = 1;

		/// <summary>
		/// Given heat flux density; 0 is an adiabatic edge.
		/// </summary>
		public const int Adiabat = 2;

		/// <summary>
		/// Surrounding temperature with a surface resistance, of the f-value calculation.
		/// </summary>
		public const int fvalue02_Flow = 3;

		/// <summary>
		/// Given heat flux density fed in by a heat source.
		/// </summary>
		public const int HeatGenerator = 4;
	}
}
