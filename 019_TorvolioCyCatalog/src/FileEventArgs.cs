using Torvolio.CyCore;
using Torvolio.PrilaZo;
using System.Windows.Forms;

namespace Torvolio.CyCatalog
{
	/// <summary>
	/// Defines the delegate for catalog file events.
	/// </summary>
	/// <param name="sender">The sender of the event.</param>
	/// <param name="e">A <see cref="CatalogFileEventArgs"/> class which describes the file.</param>
	public delegate void FileEventHandler(
		object sender,
		CatalogFileEventArgs e);
}
