using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// A writer of documents; the errors of the last write stay in <see cref="BugStack"/>.
	/// </summary>
	public interface IDocumentWriter : IWriter
	{
		ExceptionStack BugStack { get; }

		/// <summary>
		/// Writes the document to the file; with setDocumentName the document takes the file's name.
		/// </summary>
		bool Write(Document document, string fileName, bool setDocumentName);
	}
}
