using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyPlugIn;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// A category of tools that a plug-in adds to the main window (a tool box / ribbon group):
	/// its identity, name and image, the image list of the category and its tools, the tools and
	/// the handlers used for tools that have none of their own.
	/// </summary>
	public class CategoryToolsData
	{
		/// <summary>
		/// The large (32x32) images of tools by their index in the small image list.
		/// </summary>
		public class LargeImageDic : Dictionary<int, Image>
		{
		}

		private readonly Guid categoryID;

		public CategoryToolsData(Guid categoryID)
		{
			this.categoryID = categoryID;
			this.CategoryName = string.Empty;
			this.CategoryImageIndex = -1;
			this.CategoryTools = new ToolsDataList();
			this.DocumentRelated = true;
		}

		public Guid CategoryID
		{
			get { return this.categoryID; }
		}

		public string CategoryName { get; set; }

		public int CategoryImageIndex { get; set; }

		public string CategoryToolTipText { get; set; }

		/// <summary>
		/// Whether the category is shown only while a document is open.
		/// </summary>
		public bool DocumentRelated { get; set; }

		public ImageList CategoryAndToolsImageList { get; set; }

		public LargeImageDic CategoryAndToolsImageListLarge { get; set; }

		public ToolsDataList CategoryTools { get; set; }

		/// <summary>
		/// The plug-in the category belongs to.
		/// </summary>
		public IPlugIn CategoryPlugIn { get; set; }

		/// <summary>
		/// The click handler of the category's tools that have none of their own.
		/// </summary>
		public ToolClickEventHandler CategoryToolClickHandler { get; set; }

		public ToolRightClickEventHandler CategoryToolRightClickHandler { get; set; }
	}
}
