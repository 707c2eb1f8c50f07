using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// An error met while a document is loaded: the file, and the foil and file chunk it belongs
	/// to, so the chunk can be loaded again later.
	/// </summary>
	public interface IDocumentException
	{
		string FileName { get; }

		BFoil Foil { get; set; }

		FileChunk FileChunk { get; set; }
	}
}
