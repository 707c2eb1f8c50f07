namespace Brivelin.PlugIns.PsiTherm.Calculation
{
	/// <summary>
	/// Which boundary conditions a heat model is built with: those of the psi value or those of
	/// the f-value (fRsi) calculation.
	/// </summary>
	public enum eMeshCalcType
	{
		psiValue,
		fValue,
	}
}
