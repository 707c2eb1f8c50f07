/*
 * Loads a file by name and returns the result as an untyped object.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IObjectLoader {
        object Load(string fileName);
    }
}
