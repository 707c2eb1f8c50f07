using System.Windows.Forms.Design;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Design-time designer of a dialog page: a page holds the controls placed on it.
	/// </summary>
	internal class CyDialogPageDesigner : ParentControlDesigner
	{
	}
}
