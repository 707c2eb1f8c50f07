using System.Windows.Forms.Design;

namespace Torvolio.CyGUI.Controls.Design
{
	/// <summary>
	/// Design-time designer of the CatalogListView control.
	/// </summary>
	internal class CatalogListViewDesigner : ControlDesigner
	{
	}
}
