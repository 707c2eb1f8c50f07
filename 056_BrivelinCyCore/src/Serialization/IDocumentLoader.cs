using System.ComponentModel;
using System.IO;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// A loader of documents; the errors of the last load stay in <see cref="BugStack"/>.
	/// </summary>
	public interface IDocumentLoader : ILoader
	{
		ExceptionStack BugStack { get; }

		Document Load(string fileName, EventHandlerList documentDelegates);

		Document Load(Stream inStream, EventHandlerList documentDelegates);
	}
}
