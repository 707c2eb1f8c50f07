/*
 * Keeps an UltraTree of pages in step with the page nodes, using pageNodeTable to map each tree
 * node to its CyPageNode. Adding a tab stop inserts a tree node and registers it, and deleting one
 * reverses this. Selections made in code through SelectedPageNode and selections the user makes in
 * the tree both go through DoSelectPage, which raises cancellable events. A cancelled selection
 * sets the tree back while LockUIStateUpdate is true, so the tree's own event does not start a
 * second selection. Pages sit to the right of the splitter and below the header, and they are laid
 * out again on resize, on add and when the splitter moves.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinTree;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// A page container that shows the page hierarchy as a tree at the left and the selected page,
	/// under its title, at the right. Checkable pages get a check box in the tree.
	/// </summary>
	[DefaultEvent("PageDeactivating")]
	public class CyDialogTree : CyDialogPageContainer
	{
		private UltraTree tree;
		private Panel pageContainer;
		private Splitter splitter;
		private CyPageHeader pageTitleLabel;
		/// <summary>
		/// The page that was selected last, used by DoSelectPage as the previous page and by
		/// tree_AfterSelect to restore the tree after a cancelled selection.
		/// </summary>
		private CyPageNode lastPageNode;
		private ImageList imageList;

		public CyDialogTree()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			this.pageContainer = new Panel();
			this.pageTitleLabel = new CyPageHeader();
			this.tree = new UltraTree();
			this.splitter = new Splitter();
			this.pageContainer.SuspendLayout();
			((ISupportInitialize)(this.tree)).BeginInit();
			base.SuspendLayout();
			this.pageContainer.Controls.Add(this.pageTitleLabel);
			this.pageContainer.Dock = DockStyle.Fill;
			this.pageContainer.Name = "pageContainer";
			this.pageContainer.TabIndex = 2;
			this.pageTitleLabel.Dock = DockStyle.Top;
			this.pageTitleLabel.Font = new Font("Microsoft Sans Serif", 11.25f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.pageTitleLabel.ForeColor = Color.FromArgb(0, 0, 0x64);
			this.pageTitleLabel.Name = "pageTitleLabel";
			this.pageTitleLabel.Size = new Size(0x90, 20);
			this.tree.Dock = DockStyle.Left;
			this.tree.Name = "tree";
			this.tree.HideSelection = false;
			this.tree.Size = new Size(160, 0x100);
			this.tree.TabIndex = 0;
			this.tree.AfterSelect += new AfterNodeSelectEventHandler(this.tree_AfterSelect);
			this.tree.AfterCheck += new AfterNodeChangedEventHandler(this.tree_AfterCheck);
			this.splitter.BackColor = SystemColors.AppWorkspace;
			this.splitter.Location = new Point(160, 0);
			this.splitter.Name = "splitter";
			this.splitter.Size = new Size(2, 0x100);
			this.splitter.TabStop = false;
			this.splitter.SplitterMoved += new SplitterEventHandler(this.splitter_SplitterMoved);
			base.Controls.Add(this.pageContainer);
			base.Controls.Add(this.splitter);
			base.Controls.Add(this.tree);
			base.Name = "CyDialogTree";
			base.Size = new Size(0x100, 0x100);
			((ISupportInitialize)(this.tree)).EndInit();
			this.pageContainer.ResumeLayout(false);
			base.ResumeLayout(false);
		}

		[Browsable(false)]
		public override CyPageNode SelectedPageNode
		{
			get
			{
				UltraTreeNode node = this.tree.ActiveNode;
				if (node == null)
					return null;
				return (CyPageNode)this.pageNodeTable[node];
			}
			set
			{
				// DoSelectPage takes lastPageNode as the previous page, so it is first set to
				// whatever the tree shows now.
				this.lastPageNode = this.SelectedPageNode;
				if (value != null && base.ParentPageDialog != null && !base.ParentPageDialog.Visible)
					value.selectedBeforeShown = true;
				if (!this.DoSelectPage(value))
				{
					// While the lock is set, tree_AfterSelect returns at once, so changing the
					// active node does not run the selection a second time.
					this.LockUIStateUpdate = true;
					this.tree.ActiveNode = value != null ? value.TreeNode : null;
					this.LockUIStateUpdate = false;
				}
			}
		}

		[Category("Behavior")]
		public override ImageList ImageList
		{
			get { return imageList; }
			set { imageList = value; }
		}

		[Browsable(false)]
		public override CyPageHeader PageHeader
		{
			get { return this.pageTitleLabel; }
		}

		[Category("Appearance")]
		public int SplitterLeft
		{
			get { return this.splitter.Left; }
			set
			{
				// The splitter is placed after the left-docked tree, so widening the tree also
				// moves the splitter and the pages.
				this.tree.Width = value;
				this.LayoutPageContainer();
			}
		}

		internal UltraTree Tree
		{
			get { return this.tree; }
		}

		internal override void CyDialogPageContainer_AddParentTabStop(CyPageNode parentPageNode, CyPageNode pageNode)
		{
			// A page with no parent, or whose parent has no tree node yet, goes at the root of the
			// tree.
			TreeNodesCollection nodes = (parentPageNode != null && (object)parentPageNode.TreeNode != null) ? parentPageNode.TreeNode.Nodes : this.tree.Nodes;
			UltraTreeNode treeNode = new UltraTreeNode(null, pageNode.Text);
			int index = pageNode.Index;
			// An index out of range means append, so Index -1 or 7 with 3 sibling nodes both
			// insert at position 3.
			if (index < 0 || index > nodes.Count)
				index = nodes.Count;
			nodes.Insert(index, treeNode);
			if (pageNode.TreeImage != null)
				treeNode.LeftImages.Add(pageNode.TreeImage);
			pageNode.TreeNode = treeNode;
			// The table entry lets the tree's select and check events find the page node.
			this.pageNodeTable[treeNode] = pageNode;
			if (pageNode.IsShared)
				pageNode.SharedPageInstance = this.GetSharedPageInstance(pageNode.SharedPageType);
			CyDialogPage page = pageNode.DialogPage;
			if (page != null)
			{
				if (page.IsCheckable)
				{
					treeNode.Override.NodeStyle = NodeStyle.CheckBox;
					treeNode.CheckedState = page.IsChecked ? CheckState.Checked : CheckState.Unchecked;
				}
				page.TabOut += new CyPageTabOutHandler(this.OnPageTabOut);
			}
			// The parent is expanded so that the new child is visible.
			if (parentPageNode != null && (object)parentPageNode.TreeNode != null)
				parentPageNode.TreeNode.Expanded = true;
		}

		internal override void CyDialogPageContainer_DeleteTabStop(CyPageNode pageNode)
		{
			if ((object)pageNode.TreeNode != null)
			{
				// The table entry is removed together with the tree node so that no stale node
				// keeps mapping to the page.
				this.pageNodeTable.Remove(pageNode.TreeNode);
				pageNode.TreeNode.Remove();
				pageNode.TreeNode = null;
			}
			if (pageNode.DialogPage != null)
				pageNode.DialogPage.TabOut -= new CyPageTabOutHandler(this.OnPageTabOut);
		}

		internal override void PageControl_InitializeLayout()
		{
		}

		internal override void PageControl_AdjustLayout()
		{
			Size size = base.GetMaxPageExtent();
			size.Width += this.tree.Width;
			size.Width += this.splitter.Width;
			// Pages stand one pixel below the header (ResizePage).
			size.Height += this.pageTitleLabel.Bottom + 1;
			base.Size = size;
		}

		private void OnPageTabOut(object sender, CyPageTabOutEventArgs e)
		{
			CyPageNode pageNode = this.GetNeighbourPageNode((CyPageNode)sender, e.Forward);
			// Success stays false unless a neighbour exists and GetBoundaryControl finds a control
			// on its page for the direction.
			e.Success = false;
			if (pageNode != null)
			{
				this.SelectedPageNode = pageNode;
				pageNode.DialogPage.Select();
				Control control = GetBoundaryControl(pageNode.DialogPage, e.Forward);
				if (control != null)
				{
					pageNode.DialogPage.ActiveControl = control;
					e.Success = true;
				}
			}
		}

		private void CollectPageNodes(CyPageNode pageNode, ArrayList list)
		{
			list.Add(pageNode);
			foreach (CyPageNode node in pageNode.PageNodes)
				this.CollectPageNodes(node, list);
		}

		/// <summary>
		/// The pages in the order the tree shows them, parents before their children.
		/// </summary>
		protected virtual CyPageNode[] GetOrderedPageNodes()
		{
			ArrayList list = new ArrayList();
			foreach (CyPageNode pageNode in this.basePageNode.PageNodes)
				this.CollectPageNodes(pageNode, list);
			return (CyPageNode[])list.ToArray(typeof(CyPageNode));
		}

		private CyPageNode GetNeighbourPageNode(CyPageNode pageNode, bool forward)
		{
			// The order is depth-first, so root A with children A1 and A2, followed by B, gives
			// [A, A1, A2, B]. Tabbing forward from A2 reaches B, and tabbing backward from A finds
			// nothing.
			CyPageNode[] nodes = this.GetOrderedPageNodes();
			int index = Array.IndexOf(nodes, pageNode);
			if (index < 0)
				return null;
			index += forward ? 1 : -1;
			return (index >= 0 && index < nodes.Length) ? nodes[index] : null;
		}

		public CyPageNode GetPageNodeAt(Point pnt)
		{
			UltraTreeNode node = this.tree.GetNodeFromPoint(pnt);
			return node == null ? null : this.pageNodeTable[node] as CyPageNode;
		}

		/// <summary>
		/// Same sequence as the list container: deactivating and activating events (either may
		/// cancel), the page swap, then deactivated and activated. Returns true when cancelled.
		/// </summary>
		protected bool DoSelectPage(CyPageNode newPageNode)
		{
			CyPageNode prev = this.lastPageNode;
			CyPageSelectionEventArgs args = new CyPageSelectionEventArgs(prev, newPageNode);
			// When both nodes use the same page object, the page is neither hidden nor shown again
			// below.
			bool samePage = prev != null && newPageNode != null && prev.DialogPage == newPageNode.DialogPage;
			this.FirePageDeactivating(args);
			if (prev != null)
				prev.DialogPage.OnPageDeactivating(this, args);
			// If deactivation is cancelled, the activating events never fire.
			if (args.Cancel)
				return true;
			ISupportPreInitialize preInit = newPageNode != null ? newPageNode.DialogPage as ISupportPreInitialize : null;
			// A page that is still pre-initialized is finished here, before its activating events,
			// and it gets the dialog's init arguments when the dialog has them.
			if (preInit != null && preInit.PreInitialized)
			{
				preInit.PostInitialize();
				if (base.ParentPageDialog != null && base.ParentPageDialog.initDialogArgs != null)
					newPageNode.DialogPage.OnInitialize(base.ParentPageDialog.initDialogArgs);
			}
			this.FirePageActivating(args);
			if (newPageNode != null)
				newPageNode.DialogPage.OnPageActivating(this, args);
			if (args.Cancel)
				return true;
			this.LockUIStateUpdate = true;
			this.tree.ActiveNode = newPageNode != null ? newPageNode.TreeNode : null;
			this.LockUIStateUpdate = false;
			// The old page is hidden before the deactivated events, so handlers already see it
			// gone.
			if (prev != null && !samePage)
				prev.DialogPage.Hide();
			if (prev != null)
				prev.DialogPage.OnPageDeactivated(this, args);
			this.FirePageDeactivated(args);
			if (newPageNode != null && !samePage)
				this.ShowPageNode(newPageNode);
			if (newPageNode != null)
			{
				if (newPageNode.IsShared)
				{
					CySharedDialogPage sharedPage = newPageNode.DialogPage as CySharedDialogPage;
					if (sharedPage != null)
						sharedPage.OnPageInstanceChanged(newPageNode);
				}
				newPageNode.DialogPage.OnPageActivated(this, args);
				// The header shows the new node's text, or is cleared when no page is selected.
				this.pageTitleLabel.Text = newPageNode.Text;
			}
			else
				this.pageTitleLabel.Text = string.Empty;
			this.FirePageActivated(args);
			// lastPageNode changes only on success, so after a cancel it still names the page that
			// stays shown.
			this.lastPageNode = newPageNode;
			return false;
		}

		private void tree_AfterSelect(object sender, SelectEventArgs e)
		{
			// This returns at once during locked changes made in code, or when nothing is
			// selected.
			if (this.LockUIStateUpdate || e.NewSelections.Count == 0)
				return;
			CyPageNode newPageNode = (CyPageNode)this.pageNodeTable[e.NewSelections[0]];
			// Clicking the page that is already shown does nothing.
			if (newPageNode == null || newPageNode == this.lastPageNode)
				return;
			if (this.DoSelectPage(newPageNode))
			{
				this.LockUIStateUpdate = true;
				// On cancel the tree is put back on the last page, under the lock so that this
				// does not start another selection.
				this.tree.ActiveNode = this.lastPageNode != null ? this.lastPageNode.TreeNode : null;
				this.LockUIStateUpdate = false;
			}
		}

		private void tree_AfterCheck(object sender, NodeEventArgs e)
		{
			CyPageNode pageNode = (CyPageNode)this.pageNodeTable[e.TreeNode];
			if (pageNode == null || pageNode.DialogPage == null)
				return;
			bool isChecked = e.TreeNode.CheckedState == CheckState.Checked;
			// The page's IsChecked is written only when it differs, but the checked events fire on
			// every check change, with the node as both the old and the new page.
			if (pageNode.DialogPage.IsChecked != isChecked)
				pageNode.DialogPage.IsChecked = isChecked;
			CyPageSelectionEventArgs args = new CyPageSelectionEventArgs(pageNode, pageNode);
			pageNode.DialogPage.OnPageCheckedChanged(this, args);
			this.FirePageCheckedChanged(args);
		}

		private void splitter_SplitterMoved(object sender, SplitterEventArgs e)
		{
			this.LayoutPageContainer();
			// After the pages are laid out again, the dialog is asked to recompute its own size
			// for the new tree width.
			if (base.ParentPageDialog != null)
				base.ParentPageDialog.PageControl_AdjustLayout();
		}

		private void LayoutPageContainer()
		{
			foreach (Control control in this.Controls)
				if (control is CyDialogPage)
					this.ResizePage((CyDialogPage)control);
		}

		protected void ResizePage(CyDialogPage page)
		{
			// With a splitter ending at 162 and a header ending at 20, a page starts at (163, 21),
			// and in a 462 by 221 control it gets 299 by 200. Math.Max keeps the size at 0 or more
			// when the control is small.
			page.Location = new Point(this.splitter.Right + 1, this.pageTitleLabel.Bottom + 1);
			page.Size = new Size(Math.Max(0, this.Width - this.splitter.Right - 1), Math.Max(0, this.Height - this.pageTitleLabel.Bottom - 1));
		}

		protected override void OnControlAdded(ControlEventArgs e)
		{
			base.OnControlAdded(e);
			CyDialogPage page = e.Control as CyDialogPage;
			if (page != null)
			{
				// Any page added as a child control learns its container and is sized at once.
				page.PageContainer = this;
				this.ResizePage(page);
			}
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			this.LayoutPageContainer();
		}
	}
}
