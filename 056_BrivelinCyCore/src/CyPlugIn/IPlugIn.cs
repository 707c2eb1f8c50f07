using System;

namespace Torvolio.CyPlugIn
{
	/// <summary>
	/// A plug-in of the application. The host creates it from its assembly with the parameterless
	/// constructor, reads its name, author, version and description, and calls
	/// <see cref="Initialize"/> once, where the plug-in registers its tools, menus, base object
	/// types and properties with the host. Dispose is called when the application ends.
	/// </summary>
	public interface IPlugIn : IDisposable
	{
		string Name { get; }

		string Author { get; }

		string Version { get; }

		string Description { get; }

		void Initialize(IPlugInHost plugInHost);
	}
}
