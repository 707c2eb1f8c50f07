/*
 * Builds a PreviewInfo for the file at the given path.
 */
namespace Torvolio.PrilaZo.IO {
    public interface ILoaderPreviewProvider {
        PreviewInfo CreatePreviewInfo(string file);
    }
}
