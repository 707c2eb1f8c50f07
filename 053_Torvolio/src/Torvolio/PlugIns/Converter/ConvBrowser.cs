using System.Windows.Forms;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.Converter
{
	/// <summary>
	/// The converter's own view among the main window's views: it holds the converter control
	/// (file tree, file list, preview) and keeps its place between sessions.
	/// </summary>
	public class ConvBrowser : CyBaseChild
	{
		public ConvBrowser(Form mdiParent) : base(mdiParent, true)
		{
			Text = ResourceHelper.GetString("strCategoryName");
		}
	}
}
