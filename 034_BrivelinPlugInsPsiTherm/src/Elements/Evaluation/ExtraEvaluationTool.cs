using Torvolio.CyCore.PlugIn;

namespace Brivelin.PlugIns.PsiTherm.Elements.Evaluation
{
	/// <summary>
	/// Holds the toolbar entry of the extra evaluation command, which the plug-in creates once
	/// at start, and the image it shows.
	/// </summary>
	public static class ExtraEvaluationTool
	{
		/// <summary>
		/// The tool data the plug-in registers for the command.
		/// </summary>
		public static ToolsData Tool { get; set; }

		/// <summary>
		/// Image of the command: the one of the evaluation tools.
		/// </summary>
		public static int ImageIndex
		{
			get { return PsiTherm.ICON_INDEX_EvaluationColor; }
		}
	}
}
