/*
 * Edits a StoryTransferProperties object held in Data: which story to copy from, how objects are
 * transferred (with a category tree when transferring a selection) and which foils come along.
 * OnInitDialogPage fills the story list and category tree once, then UpdateDialogData moves values
 * between controls and data in either direction. Both directions and the category buttons set
 * updatingDialogData, so a nested UpdateDialogData call made while they run returns Nothing. A
 * pre-initialized instance only carries the page's size and caption and has no controls.
 */
using System;
using System.ComponentModel;
using System.Resources;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTree;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Controls;
using Torvolio.CyGUI.Base;


namespace Torvolio.CaltaRa.Model
{
	public class StoryTransferPropertiesPage : CyUserDialogPage
	{

		public StoryTransferPropertiesPage() : this(false)
		{
		}


		public StoryTransferPropertiesPage(bool preInitialize)
		{

			if (preInitialize)
			{
				// Use the minimal initialization just for selecting the dialog
				// page UI. When the dialog is selected created it will be
				// asked via get_IsPreInitialized() if this was only a pre
				// initialization, if true it will then create a new instance
				// that will be fully initialized.
				preInitialized = true;

				// Reads the same "$this" resource entries that InitializeComponent applies, so the
				// light instance reports the real page size and caption without creating any
				// controls.
				ResourceManager resources = new ResourceManager(typeof(StoryTransferPropertiesPage));
				this.preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
				this.preInitText = resources.GetString("$this.Text");
			}
			else
			{
				// Required UI designer support
				InitializeComponent();
			}
		}


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null) { components.Dispose(); }
			}
			base.Dispose(disposing);
		}


        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
			StoryTransferProperties sct = this.Data as StoryTransferProperties;
			if (sct != null)
			{
				// First we make the list of available stories.
				this.cboSourceStory.Items.Clear();
				// Names are added in b.Stories order, and UpdateDialogData maps SelectedIndex
				// straight back into b.Stories, so both must keep the same order. If the parent is
				// not a BBuilding, the list stays empty.
				BBuilding b = sct.SourceStory.Parent as BBuilding;
				if (b != null)
				{
					foreach (BStory st in b.Stories)
					{
						this.cboSourceStory.Items.Add(st.Props.ObjectName);
					}
				}
				// Now set the available object transfer types
				this.treeTransferCategories.CheckedTypes = sct.ObjectTransferList;
			}
            base.OnInitDialogPage(sender, e);
        }


		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (this.updatingDialogData)
			{
				return UpdateDialogDataResult.Nothing;
			}
			StoryTransferProperties sct = this.Data as StoryTransferProperties;
			if (sct == null)
			{
				// Returns before the guard flag is set, so there is nothing to reset here.
				return UpdateDialogDataResult.NotSpecified;
			}
			this.updatingDialogData = true;
			UpdateDialogDataResult result;
			if (!updateDialogData)
			{	// Update the UI
				// The selection is matched by name, so if two stories share a name, the first one
				// in the list is selected.
				this.cboSourceStory.SelectedItem = sct.SourceStory.Props.ObjectName;
				// The option set's items carry the values 0, 1 and 2, which are cast to and from
				// ObjectTransferType.
				this.optObjectTransfer.Value = (int)sct.ObjectTransfer;
				// Option 0 means all foils and option 1 means a chosen subset. For example,
				// FoilTransferAll false selects option 1, and choosing option 0 later writes true
				// back.
				this.optFoilTransfer.Value = sct.FoilTransferAll ? 0 : 1;
				this.treeTransferFoils.Nodes.Clear();
				int i = 0;
				// Rebuilds one checked checkbox node per foil, keyed by its GUID string, with the
				// foil in Tag so TraceCheckedNodes can read it back. The first foil's node is
				// disabled, so it cannot be unchecked.
				foreach (BFoil foil in sct.SourceStory.Foils.BaseObjectList)
				{
					UltraTreeNode n = this.treeTransferFoils.Nodes.Add(foil.ObjectGuid.ToString(), foil.Name);
					n.Override.NodeStyle = NodeStyle.CheckBox;
					n.CheckedState = System.Windows.Forms.CheckState.Checked;
					n.Tag = foil;
					if (i == 0)
					{
						// Foil for level is mandatory 
						n.Enabled = false;
					}
					i++;
				}
				result = UpdateDialogDataResult.UpdatedControlPanel;
			}
			else
			{	// Update the data
				BBuilding b = sct.SourceStory.Parent as BBuilding;
				if (b != null)
				{
					sct.SourceStory = b.Stories[this.cboSourceStory.SelectedIndex];
				}
				sct.ObjectTransfer = (StoryTransferProperties.ObjectTransferType)this.optObjectTransfer.Value;
				sct.FoilTransferAll = (int)this.optFoilTransfer.Value == 0;
				// The GUID list is cleared and refilled from top-level nodes. For example, with
				// foils A, B and C where only B is unchecked, the list ends as A and C.
				sct.FoilTransferGuids.Clear();
				foreach (UltraTreeNode n in this.treeTransferFoils.Nodes)
				{
					this.TraceCheckedNodes(n);
				}
				result = UpdateDialogDataResult.UpdatedControlPanelData;
			}
			// Runs after either direction, so the category tree and its three buttons are enabled
			// only for the Selection transfer type, and the foil tree only when not all foils are
			// transferred.
			this.treeTransferCategories.Enabled = sct.ObjectTransfer == StoryTransferProperties.ObjectTransferType.Selection;
			this.btnObjectsInvert.Enabled = sct.ObjectTransfer == StoryTransferProperties.ObjectTransferType.Selection;
			this.btnObjectsNone.Enabled = sct.ObjectTransfer == StoryTransferProperties.ObjectTransferType.Selection;
			this.btnObjectsAll.Enabled = sct.ObjectTransfer == StoryTransferProperties.ObjectTransferType.Selection;
			this.treeTransferFoils.Enabled = !sct.FoilTransferAll;
			this.updatingDialogData = false;
			return result;
		}


		void tree_MouseClickHandler(object sender, NodeEventArgs e)
		{
			this.OnDialogPageChanged(this, null);
		}

		#region buttons

		void buttonTransferAll_Click(object Sender, EventArgs e)
		{
			// The guard makes any UpdateDialogData call raised during the bulk check change return
			// Nothing.
			this.updatingDialogData = true;
			this.treeTransferCategories.SelectAll();
			this.updatingDialogData = false;
		}

		void btnSelectNone_Click(object Sender, EventArgs e)
		{
			this.updatingDialogData = true;
			this.treeTransferCategories.SelectNone();
			this.updatingDialogData = false;
		}

		void btnSelectInvert_Click(object Sender, EventArgs e)
		{
			this.updatingDialogData = true;
			this.treeTransferCategories.SelectionInvert();
			this.updatingDialogData = false;
		}

		#endregion buttons

		
		/// <summary>
		/// Handles only the given node, not its children. A Checked node adds its foil's GUID once,
		/// Unchecked removes it, and an indeterminate state leaves the list unchanged.
		/// </summary>
		private void TraceCheckedNodes(UltraTreeNode node)
		{
			if (node == null || node.Tag == null)
			{
				return;
			}
			StoryTransferProperties sct = this.Data as StoryTransferProperties;
			BFoil foil = node.Tag as BFoil;
			if (sct != null && foil != null)
			{
				if (node.CheckedState == System.Windows.Forms.CheckState.Checked)
				{
					if (!sct.FoilTransferGuids.Contains(foil.ObjectGuid))
					{
						sct.FoilTransferGuids.Add(foil.ObjectGuid);
					}
				}
				else if (node.CheckedState == System.Windows.Forms.CheckState.Unchecked)
				{
					if (sct.FoilTransferGuids.Contains(foil.ObjectGuid))
					{
						sct.FoilTransferGuids.Remove(foil.ObjectGuid);
					}
				}
			}
		}


		#region Windows designer generated code

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ComboBox cboSourceStory;
		private System.Windows.Forms.TabControl tabControl;
		private System.Windows.Forms.TabPage tabPageObjects;
		private Infragistics.Win.UltraWinEditors.UltraOptionSet optObjectTransfer;
		private Torvolio.CyCore.Controls.CategoriesTree treeTransferCategories;
		private Infragistics.Win.UltraWinEditors.UltraOptionSet optFoilTransfer;
		private Infragistics.Win.UltraWinTree.UltraTree treeTransferFoils;
		private System.Windows.Forms.Button btnObjectsNone;
		private System.Windows.Forms.Button btnObjectsAll;
		private System.Windows.Forms.Button btnObjectsInvert;
		private System.Windows.Forms.TabPage tabPageFoils;


		///<summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		///</summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StoryTransferPropertiesPage));
			Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem5 = new Infragistics.Win.ValueListItem();
			this.cboSourceStory = new System.Windows.Forms.ComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.tabControl = new System.Windows.Forms.TabControl();
			this.tabPageObjects = new System.Windows.Forms.TabPage();
			this.btnObjectsInvert = new System.Windows.Forms.Button();
			this.btnObjectsNone = new System.Windows.Forms.Button();
			this.btnObjectsAll = new System.Windows.Forms.Button();
			this.optObjectTransfer = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.treeTransferCategories = new Torvolio.CyCore.Controls.CategoriesTree();
			this.tabPageFoils = new System.Windows.Forms.TabPage();
			this.optFoilTransfer = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.treeTransferFoils = new Infragistics.Win.UltraWinTree.UltraTree();
			this.tabControl.SuspendLayout();
			this.tabPageObjects.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.optObjectTransfer)).BeginInit();
			this.tabPageFoils.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.optFoilTransfer)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.treeTransferFoils)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// cboSourceStory
			// 
			this.cboSourceStory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboSourceStory, "cboSourceStory");
			this.cboSourceStory.Name = "cboSourceStory";
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "lblSourceStory");
			this.label1.Name = "lblSourceStory";
			// 
			// tabControl
			// 
			this.tabControl.Controls.Add(this.tabPageObjects);
			this.tabControl.Controls.Add(this.tabPageFoils);
			resources.ApplyResources(this.tabControl, "tabControl");
			this.tabControl.Name = "tabControl";
			this.tabControl.SelectedIndex = 0;
			// 
			// tabPageObjects
			// 
			this.tabPageObjects.Controls.Add(this.btnObjectsInvert);
			this.tabPageObjects.Controls.Add(this.btnObjectsNone);
			this.tabPageObjects.Controls.Add(this.btnObjectsAll);
			this.tabPageObjects.Controls.Add(this.optObjectTransfer);
			this.tabPageObjects.Controls.Add(this.treeTransferCategories);
			resources.ApplyResources(this.tabPageObjects, "tabPageObjects");
			this.tabPageObjects.Name = "tabPageObjects";
			this.tabPageObjects.UseVisualStyleBackColor = true;
			// 
			// btnObjectsInvert
			// 
			resources.ApplyResources(this.btnObjectsInvert, "btnObjectsInvert");
			this.btnObjectsInvert.Name = "btnObjectsInvert";
			this.btnObjectsInvert.UseVisualStyleBackColor = true;
			this.btnObjectsInvert.Click += new System.EventHandler(this.btnSelectInvert_Click);
			// 
			// btnObjectsNone
			// 
			resources.ApplyResources(this.btnObjectsNone, "btnObjectsNone");
			this.btnObjectsNone.Name = "btnObjectsNone";
			this.btnObjectsNone.UseVisualStyleBackColor = true;
			this.btnObjectsNone.Click += new System.EventHandler(this.btnSelectNone_Click);
			// 
			// btnObjectsAll
			// 
			resources.ApplyResources(this.btnObjectsAll, "btnObjectsAll");
			this.btnObjectsAll.Name = "btnObjectsAll";
			this.btnObjectsAll.UseVisualStyleBackColor = true;
			this.btnObjectsAll.Click += new System.EventHandler(this.buttonTransferAll_Click);
			// 
			// optObjectTransfer
			// 
			this.optObjectTransfer.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem1.DataValue = 0;
			resources.ApplyResources(valueListItem1, "valueListItem1");
			valueListItem2.DataValue = 1;
			resources.ApplyResources(valueListItem2, "valueListItem2");
			valueListItem3.DataValue = 2;
			resources.ApplyResources(valueListItem3, "valueListItem3");
			this.optObjectTransfer.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2,
            valueListItem3});
			this.optObjectTransfer.ItemSpacingVertical = 2;
			resources.ApplyResources(this.optObjectTransfer, "optObjectTransfer");
			this.optObjectTransfer.Name = "optObjectTransfer";
			// 
			// treeTransferCategories
			// 
			this.treeTransferCategories.ExtendedCheckBoxes = true;
			resources.ApplyResources(this.treeTransferCategories, "treeTransferCategories");
			this.treeTransferCategories.Name = "treeTransferCategories";
			// 
			// tabPageFoils
			// 
			this.tabPageFoils.Controls.Add(this.optFoilTransfer);
			this.tabPageFoils.Controls.Add(this.treeTransferFoils);
			resources.ApplyResources(this.tabPageFoils, "tabPageFoils");
			this.tabPageFoils.Name = "tabPageFoils";
			this.tabPageFoils.UseVisualStyleBackColor = true;
			// 
			// optFoilTransfer
			// 
			this.optFoilTransfer.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem4.DataValue = 0;
			resources.ApplyResources(valueListItem4, "valueListItem4");
			valueListItem5.DataValue = 1;
			resources.ApplyResources(valueListItem5, "valueListItem5");
			this.optFoilTransfer.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem4,
            valueListItem5});
			this.optFoilTransfer.ItemSpacingVertical = 2;
			resources.ApplyResources(this.optFoilTransfer, "optFoilTransfer");
			this.optFoilTransfer.Name = "optFoilTransfer";
			// 
			// treeTransferFoils
			// 
			resources.ApplyResources(this.treeTransferFoils, "treeTransferFoils");
			this.treeTransferFoils.Name = "treeTransferFoils";
			this.treeTransferFoils.NodeConnectorStyle = Infragistics.Win.UltraWinTree.NodeConnectorStyle.None;
			// 
			// StoryTransferPropertiesPage
			// 
			this.Controls.Add(this.tabControl);
			this.Controls.Add(this.cboSourceStory);
			this.Controls.Add(this.label1);
			this.Name = "StoryTransferPropertiesPage";
			resources.ApplyResources(this, "$this");
			this.tabControl.ResumeLayout(false);
			this.tabPageObjects.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.optObjectTransfer)).EndInit();
			this.tabPageFoils.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.optFoilTransfer)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.treeTransferFoils)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion Windows designer generated code
	}
}
