/*
 * Lets an exception expose, and set, the FileChunk it concerns.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IChunkedFileException {
        FileChunk FileChunk { get; set; }
    }
}
