/*
 * Lets the user tick which object categories and which foils of the active document a view shows,
 * while the dialog data store the opposite: the types and foils left out. UpdateDialogData moves
 * values both ways. With true it reads the trees into the data, with false it fills the trees from
 * the data. The categories data are the page's own data. The foils data are found among the
 * dialog's other data objects and may be absent.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Controls;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The page of a view's visibility dialog (<see cref="ViewVisibilitySettings"/>): the kinds of objects in the
	/// categories tree and the document's foils, each ticked while the view shows it.
	/// </summary>
	public class ViewVisibilityPage : CyUserDialogPage
	{
		private readonly CategoriesTree treeCategories = new CategoriesTree();
		private readonly TreeView treeFoils = new TreeView();

		public ViewVisibilityPage()
		{
			this.Size = new System.Drawing.Size(316, 296);
			this.treeCategories.Dock = DockStyle.Left;
			this.treeCategories.Width = 180;
			this.treeCategories.Name = "treeCategories";
			this.treeFoils.Dock = DockStyle.Fill;
			this.treeFoils.CheckBoxes = true;
			this.treeFoils.Name = "treeFoils";
			// The fill tree is added before the left-docked tree so that WinForms docks the left
			// tree first and the foils tree takes only the remaining width.
			this.Controls.Add(this.treeFoils);
			this.Controls.Add(this.treeCategories);
			this.treeCategories.AfterCheck += new TreeViewEventHandler(this.OnDialogPageChanged);
			this.treeFoils.AfterCheck += new TreeViewEventHandler(this.OnDialogPageChanged);
		}

		private ViewVisibilitySettings.FoilsData Foils
		{
			// Null when the dialog holds no FoilsData; both directions of UpdateDialogData check
			// for that.
			get { return this.Data.DialogDataObjects.OfType<ViewVisibilitySettings.FoilsData>().FirstOrDefault(); }
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			ViewVisibilitySettings.CategoriesData categories = this.Data as ViewVisibilitySettings.CategoriesData;
			// The base flag makes a call that comes in while an update is running return
			// NoOperation.
			if (updatingDialogData || categories == null)
				return UpdateDialogDataResult.NoOperation;

			updatingDialogData = true;
			UpdateDialogDataResult result;
			if (updateDialogData)
			{
				// the tree shows what is visible, the data hold what is left out
				categories.ExcludedTypes.Clear();
				// Excluded means every registered type minus the ticked ones: with types A, B and
				// C and only A ticked, the data end up with B and C.
				Application.Categories.FillTypeList(categories.ExcludedTypes);
				foreach (Type type in this.treeCategories.CheckedTypes)
					categories.ExcludedTypes.Remove(type);
				if (this.Foils != null)
				{
					this.Foils.ExcludedFoils.Clear();
					foreach (TreeNode node in this.treeFoils.Nodes)
						if (!node.Checked)
							this.Foils.ExcludedFoils.Add((BFoil)node.Tag);
				}
				result = UpdateDialogDataResult.DataValidated;
			}
			else
			{
				// This is the inverse of the step above: all types minus the excluded ones are
				// ticked.
				TypeList visible = Application.Categories.CreateTypeList();
				foreach (Type type in categories.ExcludedTypes)
					visible.Remove(type);
				this.treeCategories.CheckedTypes = visible;
				this.treeFoils.Nodes.Clear();
				// Without an active document the foils tree stays empty. With no FoilsData, every
				// foil is ticked.
				if (Application.ActiveDocument != null)
					foreach (BFoil foil in Application.ActiveDocument.GetSelectableFoils())
						this.treeFoils.Nodes.Add(new TreeNode(foil.NameExtended) { Tag = foil, Checked = this.Foils == null || !this.Foils.ExcludedFoils.Contains(foil) });
				result = UpdateDialogDataResult.DialogUpdated;
			}
			updatingDialogData = false;
			return result;
		}
	}
}
