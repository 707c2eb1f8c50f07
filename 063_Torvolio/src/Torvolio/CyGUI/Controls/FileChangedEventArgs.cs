#region Using Directives

using System;

#endregion // Using Directives

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Provides a set of event data about the event that is fired when the file,
	/// given by the used <see cref="CatalogFileSelector"/>, has changed.
	/// </summary>
	public class FileChangedEventArgs: EventArgs
    {
        #region Privates

        /// <summary>
        /// Either constructor overwrites this initial value with the given file name, which may be
        /// null.
        /// </summary>
        private readonly string m_file = string.Empty;
        /// <summary>
        /// The one-argument constructor leaves this false.
        /// </summary>
        private readonly bool useObjectSize = false;
        #endregion // Privates
		
        #region Ctor
		
        /// <summary>
		/// Creates a new FileChangedEventArgs object.
		/// </summary>
        /// <param name="fileName">This is the new selected file.</param>
		public FileChangedEventArgs(string fileName)
		{
			// The file name is stored as given, without checking that it exists.
			m_file = fileName;
		}

        /// <summary>
        /// Creates a new <see cref="FileChangedEventArgs"/> object.
        /// </summary>
        /// <param name="fileName">The new selected file.</param>
        /// <param name="useObjectSize">Inficates whether the user added an object using
        /// its object size (bounderies).</param>
        /// <remarks>
        /// This information can be used, when the event is fired while the file-selection
        /// dropdown control is shown and the user double-clicks the next file.
        /// </remarks>
        public FileChangedEventArgs(string fileName, bool useObjectSize)
        {
            // The selector always uses this constructor, taking the flag from its drop-down
            // control at the moment the file is set.
            m_file = fileName;
            this.useObjectSize = useObjectSize;
        }

		#endregion // Ctor

		#region Public Properties

		/// <summary>
		/// Gets the name of the current selected file.
		/// </summary>
		public string FileName
		{
			get { return m_file; }
		}

        /// <summary>
        /// Indicates whether to use the object size of a preview-object, when creating a new
        /// object in the <see cref="TorvolioSystem"/> of the application.
        /// </summary>
        /// <remarks>
        /// This information can be used, when the event is fired while the file-selection
        /// dropdown control is shown and the user double-clicks the next file.
        /// </remarks>
        public bool UseObjectSize
        {
            get
            {
                return this.useObjectSize;
            }
        }

		#endregion // Public Properties
    }
}
