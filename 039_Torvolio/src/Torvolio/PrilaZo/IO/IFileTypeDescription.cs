/*
 * File type description with its extensions, a test of one extension, and composed file-dialog
 * filter text.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IFileTypeDescription {
        string Description { get; }
        string DefaultExtension { get; }
        string[] Extensions { get; }
        bool IncludesExtension(string extension);
        string ComposeFileDialogFilterText();
    }
}
