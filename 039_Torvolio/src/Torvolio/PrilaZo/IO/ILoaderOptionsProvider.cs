/*
 * Implemented by objects that expose a LoaderOptions instance for loading.
 */
namespace Torvolio.PrilaZo.IO {
    public interface ILoaderOptionsProvider {
        LoaderOptions LoaderOptions { get; }
    }
}
