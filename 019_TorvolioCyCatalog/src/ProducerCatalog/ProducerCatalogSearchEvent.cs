using Torvolio.CyCore;

namespace Torvolio.CyCatalog.ProducerCatalog
{
	/// <summary>
	/// Defines the delegate for producer catalog search events.
	/// </summary>
	/// <param name="sender">The sender of the event.</param>
	/// <param name="e">A <see cref="ProducerCatalogSearchEventArgs"/> class which contains 
	/// the result data.</param>
	public delegate void ProducerCatalogSearchHandler(
        object sender,
        ProducerCatalogSearchEventArgs e);
}
