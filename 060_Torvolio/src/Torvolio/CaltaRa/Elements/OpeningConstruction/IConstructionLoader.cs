/*
 * Loader and writer contracts for Construction: Load reads one from a file name, and Write returns
 * a bool.
 */
using Torvolio.PrilaZo.IO;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
	public interface IConstructionLoader : ILoader
	{
        Construction Load(string fileName);
	}

	public interface IConstructionWriter : ITorvolioWriter
	{
		bool Write(Construction construction, string fileName);
	}
}
