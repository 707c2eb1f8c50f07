namespace Torvolio.CyCatalog.Addresses
{
	/// <summary>
	/// Defines the delegate for the address catalog search events.
	/// </summary>
	/// <param name="sender">The sender of the event.</param>
	/// <param name="e">A <see cref="AddressCatalogSearchEventArgs"/> class which contains the result data.</param>
	public delegate void AddressCatalogSearchHandler(
		object sender,
		AddressCatalogSearchEventArgs e);
}
