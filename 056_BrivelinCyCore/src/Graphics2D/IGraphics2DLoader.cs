using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A loader of 2D graphics files (symbols, drawings): it reads a file into 2D view objects.
	/// </summary>
	public interface IGraphics2DLoader : ILoader
	{
		/// <summary>
		/// The objects of the file; null when it cannot be read.
		/// </summary>
		V2DObjectList Load(string fileName);
	}
}
