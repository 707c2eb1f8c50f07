/*
 * Writes an object to a file, optionally with a preview image, and returns success.
 */
using System.Drawing;

namespace Torvolio.PrilaZo.IO {
    public interface IObjectWriter {
        bool Write(object obj, string fileName);
        bool Write(object obj, string fileName, Image previewImage);
    }
}
