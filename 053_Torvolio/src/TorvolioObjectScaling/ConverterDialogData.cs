/*
 * Holds the options for converting a directory as a dialog data object. It clones and copies its
 * fields, loads and saves defaults through a configuration category, and adds one
 * ConvertDirectoryPage bound to itself. ReadDefaults returns false when the category or any option
 * is missing, but still loads every option it finds. WriteDefaults writes each option it obtains
 * and then persists the whole configuration.
 */
using ResourceHelper = Torvolio.PlugIns.Converter.ResourceHelper;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI.Base;
using Torvolio.PlugIns.Converter;

namespace TorvolioObjectScaling
{
	/// <summary>
	/// Dialog data of the directory conversion.
	/// </summary>
	internal class ConverterDialogData : CyDialogData, ICyDialogDefaultsProvider, ICyDialogPageProvider
	{
		#region Members
		bool         withStructure;
		bool         withSubDirs;
		/// <summary>
		/// These initializers apply until ReadDefaults or a copy sets the fields.
		/// </summary>
		bool         sameDirectory    = true;
		string       targetDirectory  = string.Empty;
		/// <summary>
		/// Copied and cloned, but neither read from nor written to the configuration.
		/// </summary>
		string       currentDirectory = string.Empty;
		FileHandling fileHandle       = FileHandling.Ask;
		#endregion


		#region Ctors
		internal ConverterDialogData()
		{
		}

		internal ConverterDialogData(ConverterDialogData source)
		{
			CopyValuesFrom(source);
		}
		#endregion


		#region CyDialogData
		public override object Clone()
		{
			return new ConverterDialogData(this);
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (ReferenceEquals(destination, null))
				throw new BaseArgumentNullException("destination");

			// Copying onto itself does nothing, and a destination of another type is ignored
			// without an error.
			if (ReferenceEquals(destination, this))
				return;

			ConverterDialogData target = destination as ConverterDialogData;
			if (target == null)
				return;

			target.sameDirectory    = sameDirectory;
			target.withStructure    = withStructure;
			target.withSubDirs      = withSubDirs;
			target.targetDirectory  = targetDirectory;
			target.currentDirectory = currentDirectory;
			target.fileHandle       = fileHandle;
		}
		#endregion


		#region Defaults
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool result = true;
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category != null)
			{
				// A missing option clears the result but leaves its field unchanged. A null value
				// falls back to a per-option default: false for SameDir, true for WithStructure
				// and WithSubDirs, empty for TargetDirectory, and Replace for FileHandling,
				// although a new object starts with Ask.
				CyConfigOption option = category.Options["SameDir"];
				if (option == null)
					result = false;
				else
					sameDirectory = option.Value != null ? (bool)option.Value : false;

				option = category.Options["WithStructure"];
				if (option == null)
					result = false;
				else
					withStructure = option.Value != null ? (bool)option.Value : true;

				option = category.Options["WithSubDirs"];
				if (option == null)
					result = false;
				else
					withSubDirs = option.Value != null ? (bool)option.Value : true;

				option = category.Options["TargetDirectory"];
				if (option == null)
					result = false;
				else
					targetDirectory = option.Value != null ? (string)option.Value : string.Empty;

				option = category.Options["FileHandling"];
				if (option == null)
					result = false;
				else
					fileHandle = option.Value != null ? (FileHandling)option.Value : FileHandling.Replace;
			}
			else
			{
				result = false;
			}
			return result;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool result = true;
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category != null)
			{
				// The lookup passes true as a second argument, unlike ReadDefaults. Any option
				// still returned as null is skipped without affecting the result.
				CyConfigOption option = category.Options["SameDir", true];
				if (option != null)
					option.Value = sameDirectory;

				option = category.Options["WithStructure", true];
				if (option != null)
					option.Value = withStructure;

				option = category.Options["WithSubDirs", true];
				if (option != null)
					option.Value = withSubDirs;

				option = category.Options["TargetDirectory", true];
				if (option != null)
					option.Value = targetDirectory;

				option = category.Options["FileHandling", true];
				if (option != null)
					option.Value = fileHandle;

				// The result reflects only whether persisting succeeded, not whether every option
				// was written.
				result = category.Configuration.PersistChanges();
			}
			else
			{
				result = false;
			}
			return result;
		}
		#endregion


		#region Dialog pages
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
				return false;

			ConvertDirectoryPage page = new ConvertDirectoryPage();
			// Binds the page to this object before it is placed in the tree.
			page.SetDataReference(this);
			page.ListImage = ResourceHelper.LoadBitmap("imgFolder");

			// The page goes under the parent node when one is given, otherwise at the top level of
			// the container.
			if (args.ParentPageNode != null)
				args.ParentPageNode.PageNodes.Add(page);
			else
				args.PageContainer.PageNodes.Add(page);

			return true;
		}
		#endregion


		#region Accessors
		internal bool SameDirectory
		{
			get { return sameDirectory; }
			set { sameDirectory = value; }
		}

		internal bool WithStructure
		{
			get { return withStructure; }
			set { withStructure = value; }
		}

		internal bool WithSubDirs
		{
			get { return withSubDirs; }
			set { withSubDirs = value; }
		}

		public string CurrentDirectory
		{
			get { return currentDirectory; }
			set { currentDirectory = value; }
		}

		public string TargetDirectory
		{
			get { return targetDirectory; }
			set { targetDirectory = value; }
		}

		public FileHandling FileHandle
		{
			get { return fileHandle; }
			set { fileHandle = value; }
		}
		#endregion
	}
}
