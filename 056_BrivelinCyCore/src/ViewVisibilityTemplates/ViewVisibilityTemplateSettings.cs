using System;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyCore.Settings;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.ViewVisibilityTemplates
{
	/// <summary>
	/// The view visibility templates of <see cref="GlobalConfig.ViewVisibilityTemplates"/>: each category
	/// of that configuration is one template, keyed by the Guid of the tool that applies it; the values of
	/// its options are the assembly-qualified names of the kinds of objects the view leaves out.
	/// </summary>
	public static class ViewVisibilityTemplateSettings
	{
		/// <summary>
		/// Whether the tool is the tool of a template.
		/// </summary>
		public static bool IsActiveTool(Guid toolGuid)
		{
			return GlobalConfig.ViewVisibilityTemplates.FindCategory(toolGuid.ToString()) != null;
		}

		/// <summary>
		/// Gives the active view the visibility of the tool's template (as the visibility dialog does).
		/// </summary>
		public static void OnVisibilityItemClicked(ToolBase tool)
		{
			CyConfigCategory template = GlobalConfig.ViewVisibilityTemplates.FindCategory(tool.Key);
			if (template == null || Application.ActiveViewMan == null)
			{
				return;
			}
			ViewVisibilitySettings settings = new ViewVisibilitySettings(Application.ActiveViewMan);
			bool initializeResult = settings.InitializeUpdate();
			settings.VisibleCategories.ExcludedTypes.Clear();
			foreach (CyConfigOption option in template.Options)
			{
				Type type = Type.GetType(Convert.ToString(option.Value), false);
				if (type != null)
				{
					settings.VisibleCategories.ExcludedTypes.Add(type);
				}
			}
			settings.FinalizeUpdate(initializeResult);
		}
	}
}
