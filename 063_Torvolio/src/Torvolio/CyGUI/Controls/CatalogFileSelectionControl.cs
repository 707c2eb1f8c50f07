using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// The drop-down of a CatalogFileSelector: the files of a catalog category and, when allowed,
	/// the choice to give a new object the size of the chosen file's object.
	/// </summary>
	[ToolboxItem(false)]
	public class CatalogFileSelectionControl : UserControl
	{
		private readonly CatalogCategoryListView categoryListView;
		private readonly CheckBox chkUseObjectSize;

		public CatalogFileSelectionControl()
		{
			SuspendLayout();
			categoryListView = new CatalogCategoryListView();
			categoryListView.Name = "categoryListView";
			categoryListView.Dock = DockStyle.Fill;
			chkUseObjectSize = new CheckBox();
			chkUseObjectSize.Name = "chkUseObjectSize";
			chkUseObjectSize.Dock = DockStyle.Bottom;
			chkUseObjectSize.Text = ResourceHelper.GetString("strUseObjectSize");
			Controls.Add(categoryListView);
			Controls.Add(chkUseObjectSize);
			Size = new Size(320, 360);
			ResumeLayout(false);
		}

		[Browsable(false)]
		public CatalogCategoryListView CategoryListView
		{
			get { return categoryListView; }
		}

		public CatalogCategoryType Category
		{
			get { return categoryListView.Category; }
			set { categoryListView.Category = value; }
		}

		/// <summary>
		/// Shows the choice to use the object's size.
		/// </summary>
		public bool AllowUseObjectSize
		{
			get { return chkUseObjectSize.Visible; }
			set
			{
				chkUseObjectSize.Visible = value;
				if (!value)
					chkUseObjectSize.Checked = false;
			}
		}

		/// <summary>
		/// True when the user chose to give a new object the size of the chosen object.
		/// </summary>
		public bool UseObjectSize
		{
			get { return chkUseObjectSize.Visible && chkUseObjectSize.Checked; }
		}
	}
}
