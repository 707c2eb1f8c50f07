using System;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.PlugIns.Converter;

namespace TorvolioObjectScaling {
	/// <summary>
	/// This class defines the shared dialog data for the convert to obj and convert to render file plugin.
	/// It provides and manages basic settings which can or should be changed for both plugins.
	/// </summary>
	class ConversionSettings : CyDialogData, ICyDialogDefaultsProvider, ICyDialogPageProvider {
		#region Internal attributes
		/// <summary>
		/// The defaults of including subdirectories and asking about file handling hold until the
		/// configuration overrides them.
		/// </summary>
		private bool m_withSubDirs = true;
		private FileHandling m_fileHandle = FileHandling.Ask;
		#endregion

		#region Internal constructors
		/// <summary>
		/// Constructs a default instance of this class
		/// </summary>
		internal ConversionSettings() {
		}
		#endregion

		#region Internal copy constructor
		/// <summary>
		/// Copy constructor which performs a standard copy procedure into order
		/// to support shared ownership of the instance of this class without
		/// cluttering it with reference typed member variables pointing to the
		/// same location in the owners
		/// </summary>
		/// <param name="p_source">The source instance of this class</param>
		internal ConversionSettings(ConversionSettings p_source) {
			// Field initializers have already run at this point, and CopyValuesTo then replaces
			// the copied values.
			p_source.CopyValuesTo(this);
		}
		#endregion

		#region Public interface

		#region Properties

		#region Protected Internal attributes
		/// <summary>
		/// Protected member for the name of the base directory
		/// </summary>
		protected string baseDirectory = string.Empty;

		/// <summary>
		/// Protected member for the name of the current directory
		/// </summary>
		protected string currentDirectory = string.Empty;

		/// <summary>
		/// Holds name of the material file for the conversion
		/// </summary>
		protected string materialFile = string.Empty;
		#endregion

		#region Internal attributes
		/// <summary>
		/// Internal member for the - again internal - with-sub-dirs
		/// property
		/// </summary>
		internal bool IncludeSubDirs {
			get {
				return m_withSubDirs;
			}
			set {
				m_withSubDirs = value;
			}
		}
		#endregion

		/// <summary>
		/// Gets or sets the name of the current directory
		/// </summary>
		/// <returns>The name of the current directory</returns>
		public string CurrentDirectory {
			get {
				return currentDirectory;
			}
			set {
				currentDirectory = value;
			}
		}

		/// <summary>
		/// Gets or sets the default directory
		/// </summary>
		/// <returns>The default directory</returns>
		public string BaseDirectory {
			get {
				return baseDirectory;
			}
			set {
				baseDirectory = value;
			}
		}

		/// <summary>
		/// Gets or sets the setting whether to ask for file handling or not
		/// </summary>
		/// <returns>The setting whether to ask for file handling or not</returns>
		public FileHandling FileHandle {
			get {
				return m_fileHandle;
			}
			set {
				m_fileHandle = value;
			}
		}

		/// <summary>
		/// Gets or sets the name of the material file
		/// </summary>
		/// <returns>The name of the material file</returns>
		public string MaterialFile {
			get {
				// A leading "*" marks a path relative to the default material folder. The first
				// two characters are removed before combining. For example, "*\a.mtl" becomes
				// "a.mtl" under the default path. A value that is just "*" makes Remove(0, 2)
				// throw ArgumentOutOfRangeException.
				if (materialFile.StartsWith("*")) {
					return System.IO.Path.Combine(
						IOManager.IORegistry[CyFileType.MaterialFile].DefaultPaths.GetDefaultPath(),
						materialFile.Remove(0, 2));
				}
				// Any other value, including an empty one, is returned as stored.
				return materialFile;
			}
			set {
				materialFile = value;
			}
		}
		#endregion

		#region Methods
        /// <summary>
        /// Clones the instance, so the new instance is a deep copy of the cloned instance
        /// A new variable of the type CyDialogDataObject must be created within the cloned
        /// one, containing a new variable, each reference typed one inside this instance points too, in order to prevent references
        /// to the original values inside the cloned instance and gerenate a deep copy. This also applies
        /// to the the base classes within the whole tree.
        /// </summary>
        /// <returns>A clone of the instance</returns>
        public override object Clone() {
			// The copy constructor routes through CopyValuesTo.
			return new ConversionSettings(this);
		}

        /// <summary>
        /// Copies the values to another instance of <see cref="ConversionSettings"/>, a new variable of the
        /// type CyDialogDataObject must be created within the clone, containing a new variable,
        /// each reference typed variable, this instance points to too, referring to the destination
        /// instance otherwise the new variables will refer to this instance, as destination is just a
        /// reference to another variable. This also applies to the the base classes within the whole tree.
        /// Alternatively <see cref="Clone"/> can be called, which constructs a copy by itself.
        /// </summary>
        /// <param name="destination">The destination to copy to</param>
        public override void CopyValuesTo(CyDialogData destination) {
			// A null target throws, a target of another type is ignored, and copying onto itself
			// is skipped.
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this) {
				return;
			}
			ConversionSettings targetData = destination as ConversionSettings;
			if (targetData == null) {
				return;
			}
			// The fields are strings and a bool, and strings are immutable, so assigning them is
			// enough to keep source and target independent.
			targetData.m_withSubDirs = m_withSubDirs;
			targetData.m_fileHandle = m_fileHandle;
			targetData.baseDirectory = baseDirectory;
			targetData.currentDirectory = currentDirectory;
			targetData.materialFile = materialFile;
		}

        /// <summary>
        /// Reads the default values from the xml configuration, which have been given on
        /// each singleton access
        /// </summary>
        /// <param name="eventArgs">The event arguments containing the Torvolio.CyUtil.CyConfigCategory with access to the default values</param>
        /// <returns>True if reading defaults succeeded, otherwise false</returns>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null) {
				return false;
			}

			// A missing or null option keeps the current value. A stored value of a different type
			// throws InvalidCastException when unboxed.
			CyConfigOption option = category.Options["MaterialFile"];
			if (option != null && option.Value != null) {
				materialFile = (string)option.Value;
			}
			option = category.Options["WithSubDirs"];
			if (option != null && option.Value != null) {
				m_withSubDirs = (bool)option.Value;
			}
			// The configuration key is TargetDirectory, and it feeds BaseDirectory.
			option = category.Options["TargetDirectory"];
			if (option != null && option.Value != null) {
				baseDirectory = (string)option.Value;
			}
			option = category.Options["FileHandling"];
			if (option != null && option.Value != null) {
				m_fileHandle = (FileHandling)option.Value;
			}
			// The result is true whenever a category exists, even if no option was found.
			return true;
		}

        /// <summary>
        /// Writes the defaults values given by each singleton access in the xml configuration, which will be
        /// reloaded by reading defaults next time singletons are accessed.
        /// </summary>
        /// <param name="eventArgs">The event arguments containing the Torvolio.CyUtil.CyConfigCategory with access to the default values</param>
        /// <returns>True if writing defaults succeeded, otherwise false</returns>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null) {
				return false;
			}
			// The true argument creates a missing option, so the keys exist after the first save.
			CyConfigOption option = category.Options["MaterialFile", true];
			if (option != null) {
				option.Value = materialFile;
			}
			option = category.Options["WithSubDirs", true];
			if (option != null) {
				option.Value = m_withSubDirs;
			}
			option = category.Options["TargetDirectory", true];
			if (option != null) {
				option.Value = baseDirectory;
			}
			option = category.Options["FileHandling", true];
			if (option != null) {
				option.Value = m_fileHandle;
			}
			// Persisting saves the whole configuration. This includes options that derived classes
			// set before calling this method.
			return category.Configuration.PersistChanges();
		}

		/// <summary>
		/// Adds the pages for this plugin to the given page container
		/// </summary>
		/// <param name="args">Information about the page container</param>
		/// <returns>true if it succeeded, otherwise false</returns>
		public virtual bool AddDialogPages(CyDialogPageArgs args) {
			// The base adds no pages, and derived classes supply their own.
			return true;
		}

		#endregion

		#endregion

	}
}
