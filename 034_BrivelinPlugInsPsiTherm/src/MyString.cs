namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// The lookup of the strings this assembly hides behind numbers. The hidden strings are not
	/// decoded here: each number stands for itself as an opaque key ("#" and the number), so a
	/// resource written under a number is read back under the same number.
	/// </summary>
	internal static class MyString
	{
		internal static string d(int id)
		{
			return A.ZT.L(id);
		}
	}
}
