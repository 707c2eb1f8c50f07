using System.Windows.Forms.Design;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Design-time designer of the list page container; its pages are added through PageNodes,
	/// not dropped on it.
	/// </summary>
	internal class CyDialogListDesigner : ControlDesigner
	{
	}
}
