using System.Windows.Forms.Design;

namespace Torvolio.CyGUI.Controls.Design
{
	/// <summary>
	/// Design-time designer of the CatalogTreeView control.
	/// </summary>
	internal class CatalogTreeViewDesigner : ControlDesigner
	{
	}
}
