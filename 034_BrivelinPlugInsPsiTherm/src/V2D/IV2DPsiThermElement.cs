namespace Brivelin.PlugIns.PsiTherm.V2D
{
	/// <summary>
	/// Marks the 2D objects that show results of a thermal bridge calculation; a symbol holding
	/// one of them holds thermal bridge content.
	/// </summary>
	public interface IV2DPsiThermElement
	{
	}
}
