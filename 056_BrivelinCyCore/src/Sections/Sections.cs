using System.Windows.Forms;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Sections
{
	/// <summary>
	/// The section commands of the main window: the straight section tool and the dialog of the
	/// section properties new sections take.
	/// </summary>
	public static class Sections
	{
		public static void StartStraightSectionTool(IView activeView)
		{
			if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
			{
				return;
			}
			activeView.Document.ToolStack.Push(new ToolSection(activeView.Document, activeView.ActiveFoil), true);
		}

		public static void ShowSectionDialog(Form owner)
		{
			try
			{
				SectionProperties props = Application.BaseProps.FindBaseProperties(typeof(BSection), 0) as SectionProperties;
				if (props == null)
				{
					return;
				}
				props.ShowDialog(owner);
			}
			catch (System.Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Debug);
			}
		}
	}
}
