namespace Brivelin.PlugIns.PsiTherm.Global
{
	/// <summary>
	/// Texts of the plug-in that do not depend on a detail.
	/// </summary>
	internal static class GlobalTexts
	{
		/// <summary>Name of the plug-in's folder.</summary>
		internal static string PsiTherm_PluginStringRessource_FolderClconpsi
		{
			get { return ResourceHelper.GetString("PsiTherm_PluginStringRessource_FolderClconpsi"); }
		}
	}
}
