/*
 * Base loader contract: a name and the file types it supports.
 */
namespace Torvolio.PrilaZo.IO {
    public interface ILoader {
        string Name { get; }
        FileTypeDescriptionList SupportedFileTypes { get; }
    }
}
