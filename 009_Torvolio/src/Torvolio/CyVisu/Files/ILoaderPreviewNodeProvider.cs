namespace Torvolio.CyVisu.Files
{
	using Torvolio.CyVisu.Public;

	/// <summary>
	/// A loader that can build a scene node to preview the object in a file, without loading the
	/// file into a document.
	/// </summary>
	public interface ILoaderPreviewNodeProvider
	{
		/// <summary>
		/// Returns the preview node for the object in the file, or null if it has none.
		/// </summary>
		ISceneNode LoadPreviewObject(string file);
	}
}
