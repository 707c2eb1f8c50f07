using Torvolio.PrilaZo.Windows.Forms;

namespace Torvolio.PrilaZo.IO
{
	/// <summary>
	/// Implements an loader options management that holds all importer properties.
	/// </summary>
	public class LoaderOptions : IOOptions
	{
		/// <summary>
		/// Creates a loader options instance.
		/// </summary>
		public LoaderOptions()
		{
		}
	}
}
