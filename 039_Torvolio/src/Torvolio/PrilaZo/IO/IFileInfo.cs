/*
 * Contract for objects that carry a readable and writable file name.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IFileInfo {
        string FileName { get; set; }
    }
}
