using ResourceHelper = Torvolio.PlugIns.Converter.ResourceHelper;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.Converter;

namespace TorvolioObjectScaling {
	/// <summary>
	/// This class defines the shared dialog data for the convert to material plugin
	/// </summary>
	class MatSettings : ConversionSettings {
		#region Internal attributes
		/// <summary>
		/// Normal maps are off unless the configuration turns them on.
		/// </summary>
		private bool m_useNormalMap = false;
		private bool m_withSubDirs = true;
		private FileHandling m_fileHandle = FileHandling.Ask;
		#endregion

		#region Internal constructors
		/// <summary>
		/// Constructs the internal data object and initializes its values with the ones given by the system wide configuration
		/// </summary>
		internal MatSettings() {
			// Defaults come from this plug-in's category in the global plug-in configuration. The
			// success flag of ReadDefaults is not checked.
			CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs();

			args.ConfigCategory =
				GlobalConfig.Categories[GlobalConfig.GetCategoryName(
					CyConfigCategoryType.GlobalPlugInSettings, this)];
			ReadDefaults(args);
		}
		#endregion

		#region Internal copy constructor
		/// <summary>
		/// Creates an instance of this class and copies the values of another instance to it
		/// </summary>
		/// <param name="p_source">The source instance</param>
		internal MatSettings(MatSettings p_source) {
			// Field initializers run first, and then CopyValuesTo replaces the values it covers.
			p_source.CopyValuesTo(this);
		}
		#endregion

		#region Public interface

		#region Properties

		/// <summary>
		/// Gets or sets whether to use normal maps
		/// </summary>
		/// <returns>States whether normal maps shuold be used</returns>
		public bool UseNormalMap {
			get {
				return m_useNormalMap;
			}
			set {
				m_useNormalMap = value;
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
			// The clone is built through the copy constructor, so it has what CopyValuesTo copies.
			return new MatSettings(this);
		}

        /// <summary>
        /// Copies the values to another instance of <see cref="MatSettings"/>, a new variable of the
        /// type CyDialogDataObject must be created within the clone, containing a new variable,
        /// each reference typed variable, this instance points to too, referring to the destination
        /// instance otherwise the new variables will refer to this instance, as destination is just a
        /// reference to another variable. This also applies to the the base classes within the whole tree.
        /// Alternatively <see cref="Clone"/> can be called, which constructs a copy by itself.
        /// </summary>
        /// <param name="destination">The destination to copy to</param>
        public override void CopyValuesTo(CyDialogData destination) {
			// A null target throws, a non-MatSettings target is ignored, and a self-copy is
			// skipped.
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this) {
				return;
			}
			MatSettings targetData = destination as MatSettings;
			if (targetData == null) {
				return;
			}
			// The base method is not called, so the values copied are exactly those listed here.
			targetData.m_withSubDirs = m_withSubDirs;
			targetData.baseDirectory = baseDirectory;
			targetData.currentDirectory = currentDirectory;
			targetData.materialFile = materialFile;
			targetData.m_useNormalMap = m_useNormalMap;
			targetData.m_fileHandle = m_fileHandle;
		}

        /// <summary>
        /// Reads the default values from the xml configuration, which have been given on
        /// each singleton access
        /// </summary>
        /// <param name="eventArgs">The event arguments containing the Torvolio.CyUtil.CyConfigCategory with access to the default values</param>
        /// <returns>True if reading defaults succeeded, otherwise false</returns>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {
			// Unlike the base, a single missing option makes the result false, but the remaining
			// options are still read.
			bool fRes = true;
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category != null) {
				CyConfigOption option = category.Options["MaterialFile"];
				if (option == null) {
					fRes = false;
				} else {
					// A present option with a null value resets the field to its default instead
					// of keeping the current value.
					materialFile = (option.Value != null) ? (string)option.Value : string.Empty;
				}
				option = category.Options["WithSubDirs"];
				if (option == null) {
					fRes = false;
				} else {
					m_withSubDirs = (option.Value != null) ? (bool)option.Value : true;
				}
				option = category.Options["TargetDirectory"];
				if (option == null) {
					fRes = false;
				} else {
					baseDirectory = (option.Value != null) ? (string)option.Value : string.Empty;
				}
				option = category.Options["FileHandling"];
				if (option == null) {
					fRes = false;
				} else {
					// A stored value that is not a boxed FileHandling throws InvalidCastException.
					m_fileHandle = (option.Value != null) ? (FileHandling)option.Value : FileHandling.Ask;
				}
				option = category.Options["UseNormalMap"];
				if (option == null) {
					fRes = false;
				} else {
					m_useNormalMap = (option.Value != null) ? (bool)option.Value : false;
				}
			} else {
				fRes = false;
			}
			return fRes;
		}

        /// <summary>
        /// Writes the defaults values given by each singleton access in the xml configuration, which will be
        /// reloaded by reading defaults next time singletons are accessed.
        /// </summary>
        /// <param name="eventArgs">The event arguments containing the Torvolio.CyUtil.CyConfigCategory with access to the default values</param>
        /// <returns>True if writing defaults succeeded, otherwise false</returns>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {
			// The base WriteDefaults is not called, so this method sets all five options and
			// persists them itself.
			bool fRes;
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category != null) {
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
				option = category.Options["UseNormalMap", true];
				if (option != null) {
					option.Value = m_useNormalMap;
				}
				// The result reflects only whether persisting succeeded. An option that could not
				// be created does not affect it.
				fRes = category.Configuration.PersistChanges();
			} else {
				fRes = false;
			}
			return fRes;
		}


		/// <summary>
		/// Add dialog pages appropriate to the given type for this instance to the given page container
		/// </summary>
		/// <param name="args">The CyDialogPageArgs containing the page container to add too</param>
		/// <returns>true if it succeeded, otherwise false</returns>
		public override bool AddDialogPages(CyDialogPageArgs args) {
			// A null argument means there is no container, so no page is added.
			if (args == null) {
				return false;
			}
			CyDialogPage settingsPage = new ConvertTexToMatSettingsPage();
			// The page works on this instance by reference, not on a copy.
			settingsPage.SetDataReference(this);
			settingsPage.ListImage = ResourceHelper.LoadBitmap("imgFolder");
			// The page is nested under the parent node when there is one, and otherwise it is
			// placed at the top level of the container.
			if (args.ParentPageNode != null) {
				args.ParentPageNode.PageNodes.Add(settingsPage);
			} else {
				args.PageContainer.PageNodes.Add(settingsPage);
			}
			return true;
		}

		#endregion

		#endregion

	}

}
