using System;
using System.ComponentModel;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// A catalog list view bound to one catalog category: it shows the category's catalog folder
	/// and only the file types the category's register can load.
	/// </summary>
	public class CatalogCategoryListView : CatalogListView
	{
		private CatalogCategoryType category = CatalogCategoryType.Textures;
		private IFileTypeCategory fileTypeCategory;

		/// <summary>
		/// The register of the file types of a category. A file type category, when given, takes
		/// the place of the category (e.g. backgrounds instead of all textures).
		/// </summary>
		public static IORegister GetIORegister(CatalogCategoryType category, IFileTypeCategory fileTypeCategory)
		{
			if (fileTypeCategory != null)
				return fileTypeCategory.IORegister;
			switch (category)
			{
				case CatalogCategoryType.Backgrounds:
					return IOManager.IOCategories[FileTypeCategoryType.Backgrounds].IORegister;
				case CatalogCategoryType.NormalMaps:
					return IOManager.IOCategories[FileTypeCategoryType.NormalMaps].IORegister;
				default:
					return IOManager.IORegistry[GetFileType(category)];
			}
		}

		/// <summary>
		/// The file type of the files of a catalog category.
		/// </summary>
		public static CyFileType GetFileType(CatalogCategoryType category)
		{
			switch (category)
			{
				case CatalogCategoryType.Textures:
				case CatalogCategoryType.Backgrounds:
				case CatalogCategoryType.NormalMaps:
					return CyFileType.Image;
				case CatalogCategoryType.Materials:
					return CyFileType.Material;
				case CatalogCategoryType.Projects:
					return CyFileType.Document;
				case CatalogCategoryType.Graphics2D:
				case CatalogCategoryType.Symbol:
				case CatalogCategoryType.SymbolFile2D:
				case CatalogCategoryType.Symbols_2D:
					return CyFileType.Symbol;
				case CatalogCategoryType.Patterns:
					return CyFileType.Pattern;
				case CatalogCategoryType.ObjectGroups:
					return CyFileType.ObjectGroups;
				default:
					return CyFileType.Object;
			}
		}

		[DefaultValue(CatalogCategoryType.Textures)]
		[Description("The catalog category shown by this ListView.")]
		public CatalogCategoryType Category
		{
			get { return category; }
			set
			{
				category = value;
				if (AutoUpdate)
					InitialUpdate();
			}
		}

		/// <summary>
		/// A file type category shown instead of Category (null: Category alone decides).
		/// </summary>
		[Browsable(false)]
		[DefaultValue((string)null)]
		public IFileTypeCategory FileTypeCategory
		{
			get { return fileTypeCategory; }
			set
			{
				fileTypeCategory = value;
				if (AutoUpdate)
					InitialUpdate();
			}
		}

		/// <summary>
		/// Shows the first existing folder of the category with the category's file types.
		/// </summary>
		public void InitialUpdate()
		{
			IORegister register = GetIORegister(category, fileTypeCategory);
			if (register == null)
				return;
			FilterList = register.LoadableFileTypes;
			PathList paths = fileTypeCategory != null ? fileTypeCategory.DefaultPaths : register.DefaultPaths;
			if (paths != null)
			{
				foreach (PathListItem item in paths)
				{
					if (item != null && !string.IsNullOrEmpty(item.Path) && System.IO.Directory.Exists(item.Path))
					{
						CurrentPath = item.Path;
						break;
					}
				}
			}
			UpdateListView();
		}
	}
}
