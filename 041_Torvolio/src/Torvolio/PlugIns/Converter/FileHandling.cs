/*
 * Enumerates three file-handling choices, Keep, Replace and Ask, valued 0 to 2.
 */
namespace Torvolio.PlugIns.Converter
{
    internal enum FileHandling
    {
        Keep = 0,
        Replace = 1,
        Ask = 2,
    }
}
