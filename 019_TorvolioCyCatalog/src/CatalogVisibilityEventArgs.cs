using Torvolio.CyCore;
using Torvolio.PrilaZo;
using System.Windows.Forms;

namespace Torvolio.CyCatalog
{
	/// <summary>
	/// Defines the delegate for catalog visibility events.
	/// </summary>
	/// <param name="sender">The sender of the event.</param>
	/// <param name="e">A <see cref="CatalogVisibilityEventArgs"/> class which describes the catalog.</param>
	public delegate void CatalogVisibilityEventHandler(
		object sender,
		CatalogVisibilityEventArgs e);
}
