/*
 * Writer identified by a FourCC signature and a high and low version number.
 */
namespace Torvolio.PrilaZo.IO {
    public interface ITorvolioWriter : IWriter {
        FourCC Signature { get; }
        int VersionHigh { get; }
        int VersionLow { get; }
    }
}
