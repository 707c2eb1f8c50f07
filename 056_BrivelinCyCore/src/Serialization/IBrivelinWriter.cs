using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Serialization
{
	/// <summary>
	/// A writer of the program's own chunked files: the file's signature and format version.
	/// </summary>
	public interface IBrivelinWriter
	{
		FourCC Signature { get; }

		int VersionHigh { get; }

		int VersionLow { get; }
	}
}
