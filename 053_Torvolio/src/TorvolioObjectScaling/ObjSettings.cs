using ResourceHelper = Torvolio.PlugIns.Converter.ResourceHelper;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.Converter;

namespace TorvolioObjectScaling {
	/// <summary>
	/// This class defines the shared dialog data for the convert to obj plugin
	/// </summary>
	class ObjSettings: ConversionSettings {
		#region Internal attributes
		/// <summary>
		/// Size fields start at 0 and keep that value unless the configuration supplies Height,
		/// Width or Depth.
		/// </summary>
		private double m_height;
		private double m_width;
		private bool m_useAspectRatio;
		private double m_depth;
		/// <summary>
		/// Only set through Name; it is not read, written or copied by the configuration and copy
		/// methods below.
		/// </summary>
		private string m_name;
		private bool m_bothSided;
		#endregion

		#region Internal constructors
		/// <summary>
		/// Constructs the internal data object and initializes its values with the ones given by the system wide configuration
		/// </summary>
		internal ObjSettings() {
			// The category is looked up for this instance's plug-in, so the settings come from the
			// global plug-in configuration.
			CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs();

			args.ConfigCategory =
				GlobalConfig.Categories[GlobalConfig.GetCategoryName(
					CyConfigCategoryType.GlobalPlugInSettings, this)];
			// ReadDefaults is virtual and runs while the object is being built. Its result is
			// ignored, so a missing category simply keeps the field defaults.
			ReadDefaults(args);
		}
		#endregion

		#region Internal copy constructor
		/// <summary>
		/// Creates an instance of this class and copies the values of another instance to it
		/// </summary>
		/// <param name="p_source">The source instance</param>
		internal ObjSettings(ObjSettings p_source) {
			// Field initializers of both classes run before this call, and the copy then
			// overwrites them.
			p_source.CopyValuesTo(this);
		}
		#endregion

		#region Public interface

		#region Properties
		/// <summary>
		/// Gets or sets whether to use the aspect ratio with the loaded images or not
		/// </summary>
		/// <returns>Whether to use the aspect ratio with the loaded images or not</returns>
		public bool UseAspectRatio {
			get {
				return m_useAspectRatio;
			}
			set {
				m_useAspectRatio = value;
			}
		}

		/// <summary>
		/// Gets or sets the default height
		/// </summary>
		/// <returns>The Default height</returns>
		public double Height {
			get {
				return m_height;
			}
			set {
				m_height = value;
			}
		}

		/// <summary>
		/// Gets or sets the real height
		/// </summary>
		/// <returns>The real height if UseAspectRatio is enabled, else the default height</returns>
		public double RealHeight {
			get {
				// if apect ratio is used
				if (m_useAspectRatio) {
					// the height is entered and the width follows the image, so it is the height
					return m_height;
				}
				// else return _height
				return m_height;
			}
			// The setter writes the same field as Height, whatever UseAspectRatio is.
			set {
				m_height = value;
			}
		}

		/// <summary>
		/// Gets or sets the default depth
		/// </summary>
		/// <returns>The default depth</returns>
		public double Depth {
			get {
				return m_depth;
			}
			set {
				m_depth = value;
			}
		}

		/// <summary>
		/// Gets or sets the default width
		/// </summary>
		/// <returns>The default width</returns>
		public double Width {
			get {
				return m_width;
			}
			set {
				m_width = value;
			}
		}

		/// <summary>
		/// Gets or sets the name of the default image file
		/// </summary>
		/// <returns>The name of the default image file</returns>
		public string Name {
			get {
				return m_name;
			}
			set {
				m_name = value;
			}
		}

		/// <summary>
		/// Gets or sets whether images should be renders at both sides or not
		/// </summary>
		/// <returns>Whether images should be renders at both sides or not</returns>
		public bool BothSided {
			get {
				return m_bothSided;
			}
			set {
				m_bothSided = value;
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
        public override  object Clone() {
			// The copy constructor routes through CopyValuesTo, so a clone carries exactly the
			// values that method copies.
			return new ObjSettings(this);
		}

        /// <summary>
        /// Copies the values to another instance of <see cref="ObjSettings"/>, a new variable of the
        /// type CyDialogDataObject must be created within the clone, containing a new variable,
        /// each reference typed variable, this instance points to too, referring to the destination
        /// instance otherwise the new variables will refer to this instance, as destination is just a
        /// reference to another variable. This also applies to the the base classes within the whole tree.
        /// Alternatively <see cref="Clone"/> can be called, which constructs a copy by itself.
        /// </summary>
        /// <param name="destination">The destination to copy to</param>
        public override void CopyValuesTo(CyDialogData destination) {
			// A null target is a caller error, while a target of another type is ignored without
			// an error.
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			// Copying onto itself is skipped because it would change nothing.
			if (destination == this) {
				return;
			}
			ObjSettings targetData = destination as ObjSettings;
			if (targetData == null) {
				return;
			}
			// Own fields go first and base values second. Because of that order, each class level
			// handles only the fields it declares.
			m_CopyValuesToClone(targetData);
			base.CopyValuesTo(targetData);
		}

		/// <summary>
		/// Copies the values to another clone
		/// </summary>
		/// <param name="p_destination">The clone to copy too</param>
		private void m_CopyValuesToClone(ObjSettings p_destination) {
			p_destination.m_depth = m_depth;
			p_destination.m_width = m_width;
			p_destination.m_height = m_height;
			p_destination.m_useAspectRatio = m_useAspectRatio;
			p_destination.m_bothSided = m_bothSided;
		}

		/// <summary>
        /// Reads the default values from the xml configuration, which have been given on
        /// each singleton access
        /// </summary>
        /// <param name="eventArgs">The event arguments containing the Torvolio.CyUtil.CyConfigCategory with access to the default values</param>
        /// <returns>True if reading defaults succeeded, otherwise false</returns>
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null) {
				return false;
			}
			// Each option is optional, and a missing or null option keeps the current value. A
			// stored value of another boxed type throws InvalidCastException on unboxing.
			CyConfigOption option = category.Options["Height"];
			if (option != null && option.Value != null) {
				m_height = (double)option.Value;
			}
			option = category.Options["Width"];
			if (option != null && option.Value != null) {
				m_width = (double)option.Value;
			}
			option = category.Options["Depth"];
			if (option != null && option.Value != null) {
				m_depth = (double)option.Value;
			}
			option = category.Options["UseAspectRatio"];
			if (option != null && option.Value != null) {
				m_useAspectRatio = (bool)option.Value;
			}
			// The base reads the shared options, and its result becomes the overall result. So a
			// true here means only that the category was present.
			return base.ReadDefaults(eventArgs);
		}

        /// <summary>
        /// Writes the defaults values given by each singleton access in the xml configuration, which will be
        /// reloaded by reading defaults next time singletons are accessed.
        /// </summary>
        /// <param name="eventArgs">The event arguments containing the Torvolio.CyUtil.CyConfigCategory with access to the default values</param>
        /// <returns>True if writing defaults succeeded, otherwise false</returns>
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category != null) {
				// Passing true in the indexer lets the option be created when it is absent, so a
				// first save also writes these keys.
				CyConfigOption option = category.Options["Height", true];
				if (option != null) {
					option.Value = m_height;
				}
				option = category.Options["Width", true];
				if (option != null) {
					option.Value = m_width;
				}
				option = category.Options["Depth", true];
				if (option != null) {
					option.Value = m_depth;
				}
				option = category.Options["UseAspectRatio", true];
				if (option != null) {
					option.Value = m_useAspectRatio;
				}
			}
			// The base is called even when the category is null, and it then returns false. These
			// options must be set before this call, because the base call is what persists the
			// configuration.
			return base.WriteDefaults(eventArgs);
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
			// The page receives this instance by reference, so edits made in the dialog change
			// this object directly.
			CyDialogPage settingsPage = new ConvertTexToObjSettingsPage();
			settingsPage.SetDataReference(this);
			settingsPage.ListImage = ResourceHelper.LoadBitmap("imgFolder");
			// The page nests under the parent node when there is one, and otherwise goes at the
			// top level of the container.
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
