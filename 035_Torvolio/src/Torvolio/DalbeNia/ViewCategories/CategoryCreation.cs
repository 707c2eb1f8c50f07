/*
 * Asks for a name and, when the dialog is closed with OK, adds a new view category with that name
 * to the given document.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.DalbeNia.ViewCategories;
using Torvolio.CyCore.ViewCategories;
using Torvolio.CyGUI.Base;
using Torvolio.DalbeNia.Resources;

namespace Torvolio.DalbeNia.ViewCategories
{
	public class CategoryCreation : CyDialog
	{
		private System.Windows.Forms.Label label1;
		private Infragistics.Win.UltraWinEditors.UltraTextEditor txtCategoryName;
		private readonly Torvolio.CyCore.Document _document;

		private System.ComponentModel.IContainer components = null;

		public CategoryCreation(Torvolio.CyCore.Document doc)
		{
			_document = doc;
			InitializeComponent();
			this.initiallyFocusedControl = this.txtCategoryName;
		}

		protected override void OnClosing(CancelEventArgs e)
		{
			// An empty name closes the dialog without adding anything. A name equal to an existing
			// category's name, compared with case-sensitive string equality, shows a warning and
			// cancels the close so the user can type another.
			if (this.DialogResult == DialogResult.OK && txtCategoryName.Text != string.Empty)
			{
				Torvolio.CyCore.ViewCategories.ViewCategory check = _document.ViewCategories.Find(delegate(Torvolio.CyCore.ViewCategories.ViewCategory x) { return x.ViewCategoryName == txtCategoryName.Text; });
				if (check == null)
				{
					_document.ViewCategories.Add(new Torvolio.CyCore.ViewCategories.ViewCategory(txtCategoryName.Text));
				}
				else
				{
					MessageBox.Show(Strings.strViewCategorieNameExists, Strings.strViewCategories, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					e.Cancel = true;
				}
			}
			
			// base.OnClosing runs even after e.Cancel is set, so the base handlers see the
			// cancellation.
			base.OnClosing(e);
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Designer

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CategoryCreation));
			this.label1 = new System.Windows.Forms.Label();
			this.txtCategoryName = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
			((System.ComponentModel.ISupportInitialize)(this.txtCategoryName)).BeginInit();
			this.SuspendLayout();
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// txtCategoryName
			// 
			resources.ApplyResources(this.txtCategoryName, "txtCategoryName");
			this.txtCategoryName.Name = "txtCategoryName";
			// 
			// CategoryCreation
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.txtCategoryName);
			this.Controls.Add(this.label1);
			this.Name = "CategoryCreation";
			this.Controls.SetChildIndex(this.label1, 0);
			this.Controls.SetChildIndex(this.txtCategoryName, 0);
			((System.ComponentModel.ISupportInitialize)(this.txtCategoryName)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
