using Torvolio.CyCore;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// An object that owns a view foil (a view of its own); the view settings dialog refreshes that
	/// view when the object is its target.
	/// </summary>
	public interface IViewFoilProvider
	{
		/// <summary>The object's view foil, null while it has none.</summary>
		BView GetViewFoil();
	}
}
