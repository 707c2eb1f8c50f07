/*
 * Exposes the SharedProgressData instance through which progress is shared.
 */
namespace Torvolio.PrilaZo.Threading {
    public interface IProgressDataProvider {
        SharedProgressData ProgressData { get; }
    }
}
