/*
 * Base writer contract: a name, the supported file types and writer options.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IWriter {
        string Name { get; }
        FileTypeDescriptionList SupportedFileTypes { get; }
        WriterOptions WriterOptions { get; }
    }
}
