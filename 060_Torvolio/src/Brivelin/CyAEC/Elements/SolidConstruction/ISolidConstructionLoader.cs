/*
 * Loader contract that also provides previews and loads SolidConstructionProperties from a file
 * name.
 */
using Brivelin.PrilaZo.IO;

namespace Brivelin.CyAEC.Elements.SolidConstruction
{
	public interface ISolidConstructionLoader : ILoader, IBrivelinLoader, ILoaderPreviewProvider
	{
		SolidConstructionProperties Load(string fileName);
	}
}
