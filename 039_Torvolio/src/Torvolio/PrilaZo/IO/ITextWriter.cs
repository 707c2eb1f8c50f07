/*
 * Writer that saves a RichTextBox's contents to a named file and returns success.
 */
using System.Windows.Forms;
namespace Torvolio.PrilaZo.IO {
    public interface ITextWriter : IWriter {
        bool Write(RichTextBox richTextBox, string fileName);
    }
}
