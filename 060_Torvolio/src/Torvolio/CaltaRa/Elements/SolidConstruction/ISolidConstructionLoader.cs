/*
 * Loader contract that reads SolidConstructionProperties from a file name and also offers
 * previews.
 */
using Torvolio.PrilaZo.IO;

namespace Torvolio.CaltaRa.Elements.SolidConstruction
{
	public interface ISolidConstructionLoader : ITorvolioLoader, ILoaderPreviewProvider
	{
        SolidConstructionProperties Load(string fileName);
	}
}
