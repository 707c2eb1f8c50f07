/*
 * Loader that reads a named file into a RichTextBox and returns success.
 */
using System.Windows.Forms;

namespace Torvolio.PrilaZo.IO {
    public interface ITextLoader : ILoader {
        bool Load(RichTextBox richTextBox, string fileName);
    }
}
