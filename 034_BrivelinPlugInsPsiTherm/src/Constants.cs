namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// Fixed keys of the plug-in: the text variables it offers (in the "[$Name]" form of the
	/// program's text variables) and the resource key of the detail view's label.
	/// </summary>
	internal static class Constants
	{
		internal const string TextVar_Psiv2D = "[$PsiV2D]";
		internal const string TextVar_PsiForcedAxis = "[$PsiForcedAxis]";
		internal const string TextVar_PsiForcedLin = "[$PsiForcedLin]";
		internal const string TextVar_PsiForcedNot = "[$PsiForcedNot]";
		internal const string TextVar_PsiRoofColPerimeterPsi0 = "[$PsiRoofColPerimeterPsi0]";
		internal const string TextVar_PsiRoofColPerimeterPsiA = "[$PsiRoofColPerimeterPsiA]";
		internal const string TextVar_PsiBC01 = "[$PsiBC01]";
		internal const string TextVar_PsiBC02 = "[$PsiBC02]";

		/// <summary>Resource key of the label of a new detail view.</summary>
		internal const string PsiDetailViewLabel = "strPsiDetailViewLabel";
	}
}
