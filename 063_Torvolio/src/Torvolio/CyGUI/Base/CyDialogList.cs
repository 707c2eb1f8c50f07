/*
 * Hosts a set of dialog pages behind a list bar on the left, a splitter, and a panel on the right
 * whose header shows the selected page's title. The inherited pageNodeTable maps each list bar
 * item to its page node: entries are added when a tab stop is added and removed when it is
 * deleted. Setting SelectedPageNode or clicking a list item runs DoSelectPage, which raises
 * deactivating and activating events that can cancel, then swaps the visible page and updates the
 * header. Pages added as child controls are sized into the area below the header, and tabbing past
 * a page's edge moves to the neighbouring page in tree order.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Base {
	[Designer(typeof(CyDialogListDesigner))]
	[DesignerSerializer(typeof(CyDialogListCodeDomSerializer), typeof(CodeDomSerializer))]
	[DefaultEvent("PageDeactivating")]
	[DesignTimeVisible(true)]
	public class CyDialogList : CyDialogPageContainer {
		private CyListBar listBar;
		private Panel pageContainer;
		private IContainer components;
		private Splitter splitter;
		private CyPageHeader pageTitleLabel;
		/// <summary>
		/// Page that was selected before the current change; DoSelectPage treats it as the page to
		/// deactivate, so every caller stores it just before calling DoSelectPage.
		/// </summary>
		private CyPageNode lastPageNode;

		public CyDialogList() {
			this.InitializeComponent();
		}

		protected override void Dispose(bool disposing) {
			if (disposing && (this.components != null)) {
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// The panel is added first and the list bar last, so the list bar claims the left edge and
		/// the splitter sits beside it before the fill panel takes the remaining width.
		/// </summary>
		private void InitializeComponent() {
			this.pageContainer = new Panel();
			this.pageTitleLabel = new CyPageHeader();
			this.listBar = new CyListBar();
			this.splitter = new Splitter();
			this.pageContainer.SuspendLayout();
			((ISupportInitialize)(this.listBar)).BeginInit();
			((ISupportInitialize)(this)).BeginInit();
			base.SuspendLayout();
			this.pageContainer.Controls.Add(this.pageTitleLabel);
			this.pageContainer.Dock = DockStyle.Fill;
			this.pageContainer.Location = new Point(112, 0);
			this.pageContainer.Name = "pageContainer";
			this.pageContainer.Size = new Size(0x90, 0x100);
			this.pageContainer.TabIndex = 2;
			this.pageTitleLabel.Dock = DockStyle.Top;
			this.pageTitleLabel.Font = new Font("Microsoft Sans Serif", 11.25f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.pageTitleLabel.ForeColor = Color.FromArgb(0, 0, 0x64);
			this.pageTitleLabel.Location = new Point(0, 0);
			this.pageTitleLabel.Name = "pageTitleLabel";
			this.pageTitleLabel.Size = new Size(0x90, 20);
			this.pageTitleLabel.TabIndex = 2;
			this.listBar.Dock = DockStyle.Left;
			this.listBar.ImageList = null;
			this.listBar.Location = new Point(0, 0);
			this.listBar.Name = "listBar";
			this.listBar.Size = new Size(110, 0x100);
			this.listBar.TabIndex = 0;
			this.listBar.ItemClick += new CyListBarItemClickEventHandler(this.listBar_ItemClick);
			this.splitter.BackColor = SystemColors.AppWorkspace;
			this.splitter.Location = new Point(110, 0);
			this.splitter.Name = "splitter";
			this.splitter.Size = new Size(2, 0x100);
			this.splitter.TabIndex = 1;
			this.splitter.TabStop = false;
			this.splitter.SplitterMoved += new SplitterEventHandler(this.splitter_SplitterMoved);
			base.Controls.Add(this.pageContainer);
			base.Controls.Add(this.splitter);
			base.Controls.Add(this.listBar);
			base.Name = "CyDialogList";
			base.Size = new Size(0x100, 0x100);
			this.pageContainer.ResumeLayout(false);
			((ISupportInitialize)(this.listBar)).EndInit();
			((ISupportInitialize)(this)).EndInit();
			base.ResumeLayout(false);
		}

		[Browsable(false)]
		public override CyPageNode SelectedPageNode {
			// Null when nothing is selected; otherwise the selected list bar item is looked up in
			// pageNodeTable.
			get {
				if (this.listBar.SelectedItems == 0) {
					return null;
				}
				CyListBarItem item = this.listBar.SelectedItem();
				if (item == null) {
					return null;
				}
				return (CyPageNode)this.pageNodeTable[item];
			}
			set {
				// Must be captured before the selection changes, because DoSelectPage reads it as
				// the outgoing page.
				this.lastPageNode = this.SelectedPageNode;
				// A page chosen while the parent dialog is still hidden is flagged with
				// selectedBeforeShown.
				if (((value != null) && (base.ParentPageDialog != null)) && !base.ParentPageDialog.Visible) {
					value.selectedBeforeShown = true;
				}
				// DoSelectPage returns true on a cancel; the list bar selection is then reset with
				// LockUIStateUpdate raised so listBar_ItemClick, which checks that flag, starts no
				// second selection.
				if (!this.DoSelectPage(value)) {
					this.LockUIStateUpdate = true;
					this.listBar.ClearSelection();
					if (value != null) {
						this.listBar.SelectItem(value.ListBarItem);
					}
					this.LockUIStateUpdate = false;
				}
			}
		}

		[Category("Behavior")]
		[Description("The ImageList control from which images are taken.")]
		public override ImageList ImageList {
			get => this.listBar.ImageList;
			set => this.listBar.ImageList = value;
		}

		[Browsable(false)]
		public override CyPageHeader PageHeader => this.pageTitleLabel;

		[DefaultValue(true)]
		[Category("Appearance")]
		public bool PageHeaderVisible {
			get => this.pageTitleLabel.Visible;
			set => this.pageTitleLabel.Visible = value;
		}

		[Category("Appearance")]
		public int SplitterLeft {
			get => this.splitter.Left;
			// The list bar width and the splitter's left edge take the same value, and the page
			// container is then laid out again to follow the splitter.
			set {
				this.listBar.Width = value;
				this.splitter.Left = value;
				this.LayoutPageContainer();
			}
		}

		[Category("Appearance")]
		public Color SplitterColor {
			get => this.splitter.BackColor;
			set => this.splitter.BackColor = value;
		}

		[Category("Appearance")]
		public bool SplitterVisible {
			get => this.splitter.Visible;
			set => this.splitter.Visible = value;
		}

		internal CyListBar ListBar => this.listBar;

		/// <summary>
		/// Moves focus to the previous or next page when tabbing leaves a page; e.Success stays
		/// false when there is no neighbour page or it has no boundary control to focus.
		/// </summary>
		private void OnPageTabOut(object sender, CyPageTabOutEventArgs e) {
			CyPageNode pageNode = this.GetNeighbourPageNode((CyPageNode)sender, e.Forward);
			if (pageNode != null) {
				this.SelectedPageNode = pageNode;
				pageNode.DialogPage.Select();
				Control control1 = GetBoundaryControl(pageNode.DialogPage, e.Forward);
				if (control1 != null) {
					pageNode.DialogPage.ActiveControl = control1;
					e.Success = true;
				}
				else {
					e.Success = false;
				}
			}
			else {
				e.Success = false;
			}
		}

		internal void SelectListBarItem(CyListBarItem listItem) {
			if (listItem != null) {
				this.listBar.SelectItem(listItem);
			}
		}

		/// <summary>
		/// Pre-order walk: a node is added before all of its descendants.
		/// </summary>
		private void CollectPageNodes(CyPageNode pageNode, ArrayList list) {
			list.Add(pageNode);
			foreach (CyPageNode node in pageNode.PageNodes) {
				this.CollectPageNodes(node, list);
			}
		}

		/// <summary>
		/// Looks pageNode up in the flattened order and returns its predecessor or successor. With
		/// order A, A1, B: from A1 forward gives B, backward gives A; from A backward or B forward
		/// gives null, as does a node not in the list.
		/// </summary>
		private CyPageNode GetNeighbourPageNode(CyPageNode pageNode, bool forward) {
			CyPageNode prev = null;
			CyPageNode next = null;
			CyPageNode[] nodes = this.GetOrderedPageNodes();
			CyPageNode theFound = null;
			for (int i = 0; i < nodes.Length; i++
                ) {
				prev = theFound;
				theFound = nodes[i];
				if (i < (nodes.Length - 1)) {
					next = nodes[i + 1];
				}
				else {
					next = null;
				}
				if (theFound == pageNode) {
					if (!forward) {
						return prev;
					}
					return next;
				}
			}
			return null;
		}

		/// <summary>
		/// Creates the list bar item at pageNode.Index, registers it in pageNodeTable, binds a
		/// shared page instance if needed and subscribes to TabOut; the selected image is used only
		/// when ListImage is set.
		/// </summary>
		internal override void CyDialogPageContainer_AddParentTabStop(CyPageNode parentPageNode, CyPageNode pageNode) {
			CyListBar.CyListBarItemCollection items1 = this.listBar.Items;
			CyListBarItem listItem;
			if (pageNode.ListImage != null) {
				listItem = new CyListBarItem(pageNode.Text, pageNode.ListImage, pageNode.ListSelectedImage);
			}
			else {
				listItem = new CyListBarItem(pageNode.Text, (Image)null);
			}
			items1.Insert(pageNode.Index, listItem);
			pageNode.ListBarItem = listItem;
			this.pageNodeTable[pageNode.ListBarItem] = pageNode;
			if (pageNode.IsShared) {
				pageNode.SharedPageInstance = this.GetSharedPageInstance(pageNode.SharedPageType);
			}
			pageNode.DialogPage.TabOut += new CyPageTabOutHandler(this.OnPageTabOut);
		}

		/// <summary>
		/// Undoes CyDialogPageContainer_AddParentTabStop: the table entry, the list bar item and
		/// the TabOut subscription are removed.
		/// </summary>
		internal override void CyDialogPageContainer_DeleteTabStop(CyPageNode pageNode) {
			this.pageNodeTable.Remove(pageNode.ListBarItem);
			if (pageNode.ListBarItem.ListBar != null) {
				pageNode.ListBarItem.ListBar.Items.Remove(pageNode.ListBarItem);
			}
			pageNode.ListBarItem = null;
			pageNode.DialogPage.TabOut -= new CyPageTabOutHandler(this.OnPageTabOut);
		}

		private void LayoutPageContainer() {
			// The container starts one pixel right of the splitter; with splitter Right 112 and
			// Width 256 it gets Left 113 and Width 143.
			this.pageContainer.Left = this.splitter.Right + 1;
			this.pageContainer.Width = (this.Width - this.splitter.Right) - 1;
			foreach (Control control1 in this.Controls) {
				if (control1 is CyDialogPage) {
					this.ResizePage((CyDialogPage)control1);
				}
			}
		}

		/// <summary>
		/// Returns true when a deactivating or activating handler cancels, false when the switch
		/// completes.
		/// </summary>
		protected bool DoSelectPage(CyPageNode newPageNode) {
			CyPageSelectionEventArgs args;
			bool nextPageIsDeleted = false;
			CyPageNode prev = this.lastPageNode;
			args = new CyPageSelectionEventArgs(prev, newPageNode);
			if ((prev != null) && (newPageNode != null)) {
				// Both nodes can share one DialogPage; then it is neither hidden nor shown again,
				// and only OnPageInstanceChanged tells it about the new node.
				nextPageIsDeleted = prev.DialogPage == newPageNode.DialogPage;
			}
			this.FirePageDeactivating(args);
			if (prev != null) {
				prev.DialogPage.OnPageDeactivating(this, args);
			}
			// A cancel here leaves both pages and the list bar as they were.
			if (args.Cancel) {
				return true;
			}
			ISupportPreInitialize preInit = null;
			if (newPageNode != null) {
				preInit = newPageNode.DialogPage as ISupportPreInitialize;
			}
			// A page left pre-initialized is finished here with the parent dialog's init arguments
			// before it is activated.
			if ((preInit != null) && preInit.PreInitialized) {
				preInit.PostInitialize();
				newPageNode.DialogPage.OnInitialize(base.ParentPageDialog.initDialogArgs);
			}
			this.FirePageActivating(args);
			if (newPageNode != null) {
				newPageNode.DialogPage.OnPageActivating(this, args);
			}
			if (args.Cancel) {
				return true;
			}
			// Locked so the list bar selection change cannot start a nested selection through
			// listBar_ItemClick.
			this.LockUIStateUpdate = true;
			if ((newPageNode != null) && this.listBar.Items.Contains(newPageNode.ListBarItem)) {
				this.listBar.SelectItem(newPageNode.ListBarItem);
			}
			else {
				this.listBar.ClearSelection();
			}
			this.LockUIStateUpdate = false;
			if ((prev != null) && !nextPageIsDeleted) {
				prev.DialogPage.Hide();
			}
			if (prev != null) {
				prev.DialogPage.OnPageDeactivated(this, args);
			}
			this.FirePageDeactivated(args);
			if ((newPageNode != null) && !nextPageIsDeleted) {
				this.ShowPageNode(newPageNode);
			}
			if (newPageNode != null) {
				if (newPageNode.IsShared) {
					CySharedDialogPage parentPage = newPageNode.DialogPage as CySharedDialogPage;
					if (parentPage != null) {
						parentPage.OnPageInstanceChanged(newPageNode);
					}
				}
				newPageNode.DialogPage.OnPageActivated(this, args);
				this.pageTitleLabel.Text = newPageNode.Text;
			}
			else {
				this.pageTitleLabel.Text = string.Empty;
			}
			this.FirePageActivated(args);
			return false;
		}

		/// <summary>
		/// Places a page at the container's X and one pixel under the header; with header Bottom 20
		/// and control Height 256 the page gets Y offset 21 and Height 235.
		/// </summary>
		protected void ResizePage(CyDialogPage page) {
			Point loc = this.pageContainer.Location;
			loc.Y += this.pageTitleLabel.Bottom + 1;
			Size size1 = new Size(0, 0);
			size1.Width = this.pageContainer.Width;
			size1.Height = (this.Height - this.pageTitleLabel.Bottom) - 1;
			page.Location = loc;
			page.Size = size1;
		}

		/// <summary>
		/// Designer serialization writes the color only when it differs from DarkGray, the value
		/// ResetSplitterColor restores.
		/// </summary>
		public bool ShouldSerializeSplitterColor() {
			return this.splitter.BackColor != Color.DarkGray;
		}

		public void ResetSplitterColor() {
			this.splitter.BackColor = Color.DarkGray;
		}

		/// <summary>
		/// Flattens the tree under basePageNode in pre-order; basePageNode itself is not included.
		/// </summary>
		protected virtual CyPageNode[] GetOrderedPageNodes() {
			ArrayList treeNodes = new ArrayList();
			foreach (CyPageNode pageNode in this.basePageNode.PageNodes) {
				this.CollectPageNodes(pageNode, treeNodes);
			}
			CyPageNode[] retVal = new CyPageNode[treeNodes.Count];
			treeNodes.CopyTo(retVal);
			return retVal;
		}

		/// <summary>
		/// Hit-tests the list bar; null when the point is over no item.
		/// </summary>
		public CyPageNode GetPageNodeAt(Point pnt) {
			CyListBarItem item = this.listBar.GetItemAt(pnt.X, pnt.Y);
			if (item == null) {
				return null;
			}
			return (this.pageNodeTable[item] as CyPageNode);
		}

		internal override void PageControl_InitializeLayout() {
		}

		/// <summary>
		/// Grows the control so the largest page fits beside the list bar and splitter.
		/// </summary>
		internal override void PageControl_AdjustLayout() {
			Size size = base.GetMaxPageExtent();
			size.Width += this.listBar.Width;
			size.Width += this.splitter.Width;
			// Pages stand one pixel below the header (ResizePage).
			size.Height += this.pageTitleLabel.Bottom + 1;
			base.Size = size;
		}

		/// <summary>
		/// Ignored while LockUIStateUpdate is set; a cancel reported by DoSelectPage needs no
		/// further work here.
		/// </summary>
		private void listBar_ItemClick(object sender, CyListBarItemClickEventArgs e) {
			if (!this.LockUIStateUpdate) {
				this.lastPageNode = this.SelectedPageNode;
				CyPageNode newPageNode = (CyPageNode)this.pageNodeTable[e.ListBarItem];
				this.DoSelectPage(newPageNode);
			}
		}

		/// <summary>
		/// Relayouts the pages, then lets the parent dialog recompute its size for the new list bar
		/// width.
		/// </summary>
		private void splitter_SplitterMoved(object sender, SplitterEventArgs e) {
			this.LayoutPageContainer();
			if (base.ParentPageDialog != null) {
				base.ParentPageDialog.PageControl_AdjustLayout();
			}
		}

		/// <summary>
		/// Every CyDialogPage added as a child control is bound to this container and sized into
		/// the page area.
		/// </summary>
		protected override void OnControlAdded(ControlEventArgs e) {
			base.OnControlAdded(e);
			if (e.Control is CyDialogPage) {
				CyDialogPage page = (CyDialogPage)e.Control;
				page.PageContainer = this;
				this.ResizePage(page);
			}
		}

		protected override void OnResize(EventArgs e) {
			base.OnResize(e);
		}
	}
}
