namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.Text;

    /// <summary>
    /// A file type as loaders and writers name it: a description for the user and its
    /// extensions (with the leading dot, e.g. ".cyg"); the first extension is the default.
    /// </summary>
    [Serializable]
    public class FileTypeDescription : IFileTypeDescription
    {
        public FileTypeDescription(string description, params string[] extensions)
        {
            if (extensions == null || extensions.Length == 0)
            {
                throw new BaseArgumentException("FileTypeDescription(): at least one extension is needed!", "extensions");
            }

            this.description = description;
            // Callers give extensions with and without their dot ("cys", ".pdf"); they are kept with it.
            this.extensions = Array.ConvertAll(extensions, e => !string.IsNullOrEmpty(e) && e[0] != '.' && e[0] != '#' ? "." + e : e);
        }

        /// <summary>A file type with extensionCount empty extension slots, filled by the caller.</summary>
        public FileTypeDescription(string description, int extensionCount)
        {
            this.description = description;
            this.extensions = new string[extensionCount];
        }

        /// <summary>Gets the description shown to the user.</summary>
        public string Description
        {
            get { return this.description; }
        }

        /// <summary>Gets the first extension.</summary>
        public string DefaultExtension
        {
            get { return this.extensions[0]; }
        }

        /// <summary>Gets all extensions.</summary>
        public string[] Extensions
        {
            get { return this.extensions; }
        }

        /// <summary>Tells whether the extension (with its dot, any case) is one of this type.</summary>
        public bool IncludesExtension(string extension)
        {
            foreach (string ext in this.extensions)
            {
                if (string.Compare(ext, extension, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>Returns the filter of a file dialog, e.g. "Profiles (*.profile)|*.profile".</summary>
        public string ComposeFileDialogFilterText()
        {
            StringBuilder patterns = new StringBuilder();
            foreach (string ext in this.extensions)
            {
                if (patterns.Length > 0)
                {
                    patterns.Append(';');
                }

                patterns.Append('*').Append(ext);
            }

            return string.Format("{0} ({1})|{1}", this.description, patterns);
        }

        public override string ToString()
        {
            return this.description;
        }

        private readonly string description;
        private readonly string[] extensions;
    }
}
