/*
 * Shows a tree of the active document's foils with checkboxes and lets the user pick one as the
 * destination for the selected objects. Init scans the selection first. Objects that do not forbid
 * BFoilAEC foils make the tree also list buildings, their stories and those stories' foils.
 * Objects that do forbid them only set a flag that later asks for confirmation. OnAfterCheck keeps
 * a single check and records its foil in DestinationFoil, which OnFinishingDialog validates on OK.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyCore.ViewCategories;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Infragistics.Win.UltraWinTree;
using Torvolio.DalbeNia.Resources;
using Torvolio.DalbeNia.Misc;
using Torvolio.CyMath;
using Application = Torvolio.CyCore.Application;
using DefaultableBoolean = Infragistics.Win.DefaultableBoolean;

namespace Torvolio.DalbeNia.Misc
{
	public class ChangeFoilDialog : CyDialog
	{
		private Label label2;
		private Infragistics.Win.UltraWinTree.UltraTree UltraTree;

		public ChangeFoilDialog()
		{
			InitializeComponent();
			this.Init(Application.ActiveDocument);
		}

		private bool _bSuppressEvent = false;
		private BFoil _foilDestination;
		private bool _bErrorOnMove = false;
		private BFoil _copyFoil;

		private System.ComponentModel.IContainer components = null;

		private bool _copyContained = false;

		public BFoil DestinationFoil
		{

			get { return _foilDestination; }
			set { _foilDestination = value; }
		}
		protected override void OnFinishingDialog(object sender,CyFinishDialogEventArgs e)
		{
			if (e.Result != DialogResult.OK)
				return;

			// Without a chosen foil the dialog stays open, because setting e.Cancel stops it from
			// closing.
			if (_foilDestination == null)
			{
				MessageBox.Show(Strings.strNoFoilChosen, Strings.strMoveTo, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				e.Cancel = true;
				return;
			}

			if (_foilDestination is BFoilAEC)
			{
				// When the destination is a BFoilAEC and some selected objects forbid that foil
				// type, the user must confirm with OK; Cancel keeps the dialog open to choose
				// another foil.
				if (_copyContained)
				{
					if (MessageBox.Show(Strings.msgNotCopyableObjects, Strings.strMoveObjects, MessageBoxButtons.OKCancel) == DialogResult.Cancel)
						e.Cancel = true;
				}
				
			}
		}

		private void Init(Document doc)
		{
			if (doc == null)
				return;

			_copyContained = false;
			_bErrorOnMove = false;

			// Check what is selected

			foreach (IBaseObject obj in Application.ActiveDocument.SelectedObjects)
			{
				IForbiddenFoilsProvider o = obj as IForbiddenFoilsProvider;
				// An object that is not an IForbiddenFoilsProvider counts the same as one whose
				// forbidden list lacks BFoilAEC. A mixed selection can set both flags.
				if ((o==null)||(!(o.ForbiddenFoils.Contains(typeof(BFoilAEC)))))
					_bErrorOnMove = true;
				else
					_copyContained = true;
			}



			// The document node is added before the environment check, so a document without an
			// environment shows just this node. Its Tag holds the Document, which the Add*Node
			// helpers read to build key prefixes.
			UltraTreeNode documentNode = UltraTree.Nodes.Add(doc.DocumentGuid.ToString(), doc.DocumentName);
			documentNode.Override.LabelEdit = DefaultableBoolean.True;
			documentNode.Tag = doc;

			BEnvironment env = AECManager.GetEnvironment(doc);
			if (env == null)
				return;

			this.UltraTree.BeginUpdate();
			documentNode.Nodes.Clear();



			if (_bErrorOnMove)
			{
				foreach (BBuilding objBuilding in env.Buildings)
				{
					AddBuildingNode(documentNode, objBuilding);
				}
			}

			if (doc.FoilShell != null)
				AddFoilNode(documentNode, documentNode, doc.FoilShell);
			else
				AddFoilNode(documentNode, documentNode, env.Terrain.Foil);
			
			documentNode.Expanded = true;
			this.UltraTree.EndUpdate(true);
		}
		private void AddBuildingNode(UltraTreeNode parentNode, BBuilding building)
		{

			string key = building.ObjectGuid.ToString();
			Document doc = parentNode.Tag as Document;
			if (doc != null)
				key = doc.DocumentGuid.ToString() + key;

			UltraTreeNode newNode;
			// Keys are the document GUID followed by the building GUID. An existing node with that
			// key is replaced at the same index, so sibling order stays the same.
			int idx = parentNode.Nodes.IndexOf(key);
			if (idx >= 0)
			{
				parentNode.Nodes.RemoveAt(idx);
				newNode = parentNode.Nodes.Insert(idx, key, building.Props.ObjectName);
			}
			else
			{
				newNode = parentNode.Nodes.Add(key, building.Props.ObjectName);
			}

			InitTreeNode(newNode, false, ResourceHelper.LoadBitmap("Building_16x16.bmp"), building, DefaultableBoolean.True);

			foreach (BStory objStory in building.Stories)
			{
				AddStoryNode(parentNode, newNode, objStory);
			}


		}

		private void AddStoryNode(UltraTreeNode parentNode, UltraTreeNode sourceNode, BStory story)
		{

			string key = story.ObjectGuid.ToString();
			Document doc = parentNode.Tag as Document;
			if (doc != null)
				key = doc.DocumentGuid.ToString() + key;


			UltraTreeNode newNode;
			int idx = sourceNode.Nodes.IndexOf(key);
			if (idx >= 0)
			{
				sourceNode.Nodes.RemoveAt(idx);
				newNode = sourceNode.Nodes.Insert(idx, key, story.Props.ObjectName);
			}
			else
			{
				newNode = sourceNode.Nodes.Add(key, story.Props.ObjectName);
			}


			InitTreeNode(newNode, false, ResourceHelper.LoadBitmap("Story_16x16.bmp"), story, DefaultableBoolean.True);


			foreach (IBaseObject obj in story.Foils.BaseObjectList)
			{
				BFoil objFoil = (BFoil)obj;
				if (objFoil != null)
				{
					AddFoilNode(parentNode, newNode, objFoil);
				}
			}

			// Stories that end up with no foil nodes are removed again, so only stories that hold
			// foils appear.
			if (newNode.Nodes.Count == 0)
			{
				sourceNode.Nodes.Remove(newNode);
			}
			else
				newNode.Expanded = true;
		}

		private static bool AddFoilNode(UltraTreeNode treeViewNode, UltraTreeNode parentNode, BFoil foil)
		{
			string key = foil.ObjectGuid.ToString();
			Document doc = treeViewNode.Tag as Document;
			if (doc != null)
				key = doc.DocumentGuid.ToString() + key;

			try
			{
				UltraTreeNode objNode = parentNode.Nodes.Add(key, foil.Name);
				InitTreeNode(objNode, true, ResourceHelper.LoadBitmap("imgFoil16"), foil, DefaultableBoolean.True);
				// InitTreeNode checks each checkbox node, so it is unchecked again here and the
				// dialog opens with nothing selected.
				objNode.CheckedState = CheckState.Unchecked;
				IRestrictedFoil rf = foil as IRestrictedFoil;
				if ((rf!=null)&&(Application.ActiveView!=null))
				{
					// A restricted foil is enabled only when the active view's ViewMan type is
					// among its allowed ones. Without an active view, its Enabled state is left as
					// it is.
					objNode.Enabled = rf.AllowedViewMans.Contains(Application.ActiveView.ViewMap.ViewMan.GetType());
				}
				foreach (IBaseObject obj in foil.BaseObjectList)
				{
					BFoil objFoil = obj as BFoil;
					if (objFoil != null)
					{
						AddFoilNode(treeViewNode, objNode, objFoil);
					}
				}
			}
			catch
			{ }
			// The result is true when the document node has any children at all, not only when
			// this foil was added.
			return (treeViewNode.Nodes.Count > 0);
		}


		private static void InitTreeNode(UltraTreeNode treeNode, bool useChecked, Image icon, object cyObject, DefaultableBoolean labelEdit)
		{
			if (useChecked == true)
			{
				treeNode.Override.NodeStyle = NodeStyle.CheckBox;
				treeNode.CheckedState = CheckState.Checked;
			}
			treeNode.LeftImages.Add(icon);
			treeNode.Override.LabelEdit = labelEdit;
			treeNode.Tag = cyObject;
		}

		private void OnAfterCheck(object sender, NodeEventArgs e)
		{
			if (_bSuppressEvent)
				return;

			// Setting CheckedState inside this handler raises AfterCheck again, so _bSuppressEvent
			// makes those nested calls return at once. The whole tree is unchecked from its first
			// root node, and then only this node is checked, so at most one choice stands.
			if (e.TreeNode.CheckedState == CheckState.Checked)
			{
				// checked one node should unchecked all others
				_bSuppressEvent = true;
				if (UltraTree.Nodes.Count > 0)
					this.UnChecknode(UltraTree.Nodes[0]);
				e.TreeNode.CheckedState = CheckState.Checked;

				BFoil foil = e.TreeNode.Tag as BFoil;
				if (foil != null)
				{
					this.DestinationFoil = foil;
				}
				_bSuppressEvent = false;
			}
			else
			{
				// Unchecking the current node by hand clears the choice, so OnFinishingDialog will
				// refuse OK.
				DestinationFoil = null;
			}

		}

		private void UnChecknode(UltraTreeNode node)
		{
			if (node == null)
				return;

			node.CheckedState = CheckState.Unchecked;

			foreach (UltraTreeNode childnode in node.Nodes)
			{
				childnode.CheckedState = CheckState.Unchecked;
				if (childnode.Nodes.Count > 0)
					this.UnChecknode(childnode);
			}
		}


		public void Initialize(BFoil objFoil)
		{
			_copyFoil = objFoil;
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChangeFoilDialog));
			this.label2 = new System.Windows.Forms.Label();
			this.UltraTree = new Infragistics.Win.UltraWinTree.UltraTree();
			((System.ComponentModel.ISupportInitialize)(this.UltraTree)).BeginInit();
			this.SuspendLayout();
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// treeView
			// 
			resources.ApplyResources(this.UltraTree, "treeView");
			this.UltraTree.Name = "treeView";
								   this.UltraTree.AfterCheck += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(this.OnAfterCheck);
			// 
			// ChangeFoilDialog
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.UltraTree);
			this.Controls.Add(this.label2);
			this.Name = "ChangeFoilDialog";
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.UltraTree, 0);
			((System.ComponentModel.ISupportInitialize)(this.UltraTree)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
