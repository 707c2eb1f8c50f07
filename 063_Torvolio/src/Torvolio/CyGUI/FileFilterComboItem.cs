/*
 * An entry for a file-type filter list that pairs a display text with an optional file type and an
 * optional loader or writer. There are three kinds of entry. The parameterless constructor gives
 * an "all files" entry with no file type. The loader-list constructor builds one file type holding
 * the extensions of every supported type. The other constructors take a single file type, and the
 * text comes from ComposeFileDialogFilterText.
 */
using System.Collections.Generic;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyGUI
{
    public class FileFilterComboItem
    {
        /// <summary>
        /// The empty default is only a fallback, because every constructor assigns the text.
        /// </summary>
        private readonly string text = string.Empty;
        /// <summary>
        /// This is null for the "all files" entry, which is how it can be told apart from the
        /// others.
        /// </summary>
        private readonly IFileTypeDescription fileType;
        private readonly ILoader loader;
        private readonly IWriter writer;

        public FileFilterComboItem()
        {
            // All files filter
            text = ResourceHelper.GetString("strFilterAllFiles");
        }

        public FileFilterComboItem(ILoaderList loaderList) : this(ComputeFileFilterAllSupportedTypes(loaderList))
        { }

        public FileFilterComboItem(IFileTypeDescription fileType)
        {
            if (fileType == null)
                throw new BaseArgumentNullException("fileType");

            text = fileType.ComposeFileDialogFilterText();

            this.fileType = fileType;
        }

        public FileFilterComboItem(IFileTypeDescription fileType, ILoader loader) : this(fileType)
        {
            // At most one of loader and writer is set, depending on the constructor; the other
            // stays null.
            this.loader = loader;
        }

        public FileFilterComboItem(IFileTypeDescription fileType, IWriter writer) : this(fileType)
        {
            this.writer = writer;
        }

        public string Text { get { return text; } }
        public IFileTypeDescription FileType { get { return fileType; } }
        public ILoader Loader { get { return loader; } }
        public IWriter Writer { get { return writer; } }

        /// <summary>
        /// Returns the display text, so list controls that show items through ToString display this
        /// text.
        /// </summary>
        public override string ToString()
        {
            return text;
        }

        /* Private members */

        private static IFileTypeDescription ComputeFileFilterAllSupportedTypes(ILoaderList loaderList)
        {
            // Extensions are collected in loader order and then file-type order. Duplicates are
            // kept, so an extension supported by two loaders appears twice.
            List<string> supportedExtensions = new List<string>();

            // The list must also implement ILoaderCollection for this cast to succeed.
            foreach (ILoader loader in (ILoaderCollection)loaderList)
                foreach (IFileTypeDescription fileType in loader.SupportedFileTypes)
                    supportedExtensions.AddRange(fileType.Extensions);

            // The description is created with room for exactly the collected count, and then
            // filled by index. With no loaders or extensions the count is zero and the entry has
            // no extensions.
            FileTypeDescription result = new FileTypeDescription(ResourceHelper.GetString("strFilterAllSupportedFiles"), supportedExtensions.Count);
            
            for (int i = 0; i < supportedExtensions.Count; i++)
                result.Extensions[i] = supportedExtensions[i];

            return result;
        }
    }
}
