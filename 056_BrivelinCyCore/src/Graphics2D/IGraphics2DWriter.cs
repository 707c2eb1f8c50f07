using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A writer of 2D graphics files: it writes 2D view objects into a file.
	/// </summary>
	public interface IGraphics2DWriter : IWriter
	{
		/// <summary>
		/// Writes the objects into the file; false when it cannot be written.
		/// </summary>
		bool Write(V2DObjectList v2dObjects, string fileName);
	}
}
