namespace A
{
	/// <summary>
	/// Kind of a finite volume boundary face: V not set, U given flux, P surrounding temperature
	/// with surface resistance, F fixed temperature.
	/// </summary>
	internal enum FvmBoundaryKind
	{
		V,
		U,
		P,
		F
	}
}
