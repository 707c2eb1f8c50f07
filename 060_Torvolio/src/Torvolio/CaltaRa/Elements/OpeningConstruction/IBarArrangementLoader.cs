/*
 * Loader and writer contracts for BarArrangement: Load builds one from a file name, and Write
 * stores one and returns a bool.
 */
using Torvolio.PrilaZo.IO;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    public interface IBarArrangementLoader : ILoader
    {
        OpeningConstruction.BarArrangement Load(string fileName);
    }

    public interface IBarArrangementWriter : ITorvolioWriter
    {
        bool Write(OpeningConstruction.BarArrangement barArrangement, string fileName);
    }
}
