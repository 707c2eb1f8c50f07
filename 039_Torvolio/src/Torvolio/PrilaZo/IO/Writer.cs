/*
 * Abstract base for writers. It owns a list of supported file type descriptions and a
 * WriterOptions bag, and it corrects a target path so that its extension matches a supported type.
 */
using System.IO;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PrilaZo.IO
{    
    public abstract class Writer : IWriter
    {
        private FileTypeDescriptionList _supportedFileTypes = null;
        private WriterOptions _writerOptions = null;

        public abstract string Name
        {
            get;
        }

        /// <summary>
        /// Delegates with a file-type capacity of 1.
        /// </summary>
        public Writer() : this(1) { ; }
        public Writer(int fileTypesCapacity)
        {
            _supportedFileTypes = new FileTypeDescriptionList(fileTypesCapacity);
            _writerOptions = new WriterOptions();
        }

        public FileTypeDescriptionList SupportedFileTypes
        {
            get { return _supportedFileTypes; }
        }
        
        public WriterOptions WriterOptions
        {
            get { return _writerOptions; }
        }
         
        /// <summary>
        /// Entry 0 of SupportedFileTypes acts as the default, so at least one file type must be
        /// registered before this is called.
        /// </summary>
        public string ValidateFileExtension(string path)
        {
            string extension = System.IO.Path.GetExtension(path);
            // Path.GetExtension returns the extension with its dot, so "scene" gets the default
            // extension appended, while "scene.xyz" with an unsupported ".xyz" has it replaced.
            if (extension == null || extension == string.Empty)
                return path + _supportedFileTypes[0].DefaultExtension;
            else if (! _supportedFileTypes.IncludesExtension(extension))
                return System.IO.Path.ChangeExtension(path, _supportedFileTypes[0].DefaultExtension);

            return path;
        }
    }
}
