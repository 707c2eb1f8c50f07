using System;
using System.Drawing;
using Infragistics.Win.UltraWinTree;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// One page of a page dialog in the page hierarchy: the page, the data it edits, its text and
	/// images in the list and the tree, and its child pages. A node of a shared page type holds
	/// only the type and its own data; the container hands it the one shared page instance.
	/// </summary>
	public class CyPageNode
	{
		private CyDialogPageContainer pageContainer;
		private CyPageNode parent;
		private readonly CyPageNodeCollection pageNodes;
		private CyDialogPage dialogPage;
		private readonly Type sharedPageType;
		private readonly CyDialogData sharedDataObject;
		private readonly bool isDummyNode;
		private string text = string.Empty;
		private Image listImage;
		private Image listSelectedImage;
		private Image treeImage;
		private Image treeSelectedImage;
		private UltraTreeNode treeNode;

		/// <summary>True for a page that was created pre-initialized: it is not scaled again when shown.</summary>
		internal bool isPreInitialized;
		/// <summary>Set when the node was selected before its dialog became visible.</summary>
		internal bool selectedBeforeShown;
		/// <summary>The item of the node in a list bar container.</summary>
		internal CyListBarItem ListBarItem;
		/// <summary>The shared page instance a shared node shows, got from its container.</summary>
		internal CySharedDialogPage SharedPageInstance;

		/// <summary>
		/// A placeholder node: holds the child nodes of a page that is not yet placed in a dialog.
		/// </summary>
		public CyPageNode()
		{
			isDummyNode = true;
			pageNodes = new CyPageNodeCollection(this);
		}

		/// <summary>
		/// The base node of a page container; its children are the container's top-level pages.
		/// </summary>
		public CyPageNode(CyDialogPageContainer pageContainer)
		{
			this.pageContainer = pageContainer;
			pageNodes = new CyPageNodeCollection(this);
		}

		public CyPageNode(CyDialogPage dialogPage)
		{
			pageNodes = new CyPageNodeCollection(this);
			SetDialogPage(dialogPage);
		}

		/// <summary>
		/// A node whose page is created from its type; a CySharedDialogPage type is not created here
		/// but shared by all nodes of that type in one container, each showing its own data object.
		/// </summary>
		public CyPageNode(Type pageType, CyDialogData dataObject)
		{
			if (pageType == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("pageType");
			pageNodes = new CyPageNodeCollection(this);
			if (typeof(CySharedDialogPage).IsAssignableFrom(pageType))
			{
				sharedPageType = pageType;
				sharedDataObject = dataObject;
			}
			else
			{
				CyDialogPage page = (CyDialogPage)Activator.CreateInstance(pageType);
				if (dataObject != null)
					page.SetDataReference(dataObject);
				SetDialogPage(page);
			}
		}

		private void SetDialogPage(CyDialogPage page)
		{
			dialogPage = page;
			if (page == null)
				return;
			ISupportPreInitialize preInit = page as ISupportPreInitialize;
			isPreInitialized = preInit != null && preInit.PreInitialized;
			text = page.Text;
			if (string.IsNullOrEmpty(text) && preInit != null && preInit.PreInitText != null)
				text = preInit.PreInitText;
			listImage = page.ListImage;
			listSelectedImage = page.ListSelectedImage;
			treeImage = page.TreeImage;
			treeSelectedImage = page.TreeSelectedImage;
		}

		/// <summary>
		/// The page the node shows: its own page, or the shared instance of a shared node.
		/// </summary>
		public CyUserDialogPage DialogPage
		{
			get
			{
				if (sharedPageType != null)
					return SharedPageInstance;
				return dialogPage as CyUserDialogPage;
			}
		}

		/// <summary>
		/// The data object the node's page edits.
		/// </summary>
		public CyDialogData DataObject
		{
			get
			{
				if (sharedPageType != null)
					return sharedDataObject;
				return dialogPage != null ? dialogPage.Data : null;
			}
		}

		public CyPageNodeCollection PageNodes
		{
			get { return pageNodes; }
		}

		public CyPageNode Parent
		{
			get { return parent; }
		}

		public CyDialogPageContainer DialogPageContainer
		{
			get
			{
				if (pageContainer != null)
					return pageContainer;
				return parent != null ? parent.DialogPageContainer : null;
			}
		}

		/// <summary>
		/// Position of the node among its parent's nodes, -1 when it has no parent.
		/// </summary>
		public int Index
		{
			get { return parent != null ? parent.PageNodes.IndexOf(this) : -1; }
		}

		public bool IsDummyNode
		{
			get { return isDummyNode; }
		}

		public bool IsShared
		{
			get { return sharedPageType != null; }
		}

		public Type SharedPageType
		{
			get { return sharedPageType; }
		}

		public string Text
		{
			get { return text; }
			set
			{
				text = value ?? string.Empty;
				if (dialogPage != null && dialogPage.Text != text)
					dialogPage.Text = text;
				if (ListBarItem != null)
					ListBarItem.Caption = text;
				if ((object)treeNode != null)
					treeNode.Text = text;
			}
		}

		public Image ListImage
		{
			get { return listImage; }
			set { listImage = value; }
		}

		public Image ListSelectedImage
		{
			get { return listSelectedImage; }
			set { listSelectedImage = value; }
		}

		public Image TreeImage
		{
			get { return treeImage; }
			set { treeImage = value; }
		}

		public Image TreeSelectedImage
		{
			get { return treeSelectedImage; }
			set { treeSelectedImage = value; }
		}

		/// <summary>
		/// The node of a tree container that shows this page (null in other containers).
		/// </summary>
		public UltraTreeNode TreeNode
		{
			get { return treeNode; }
			set { treeNode = value; }
		}

		/// <summary>
		/// Links the node to its parent and its page to the parent's container.
		/// </summary>
		internal void Attach(CyPageNode parentNode)
		{
			parent = parentNode;
			CyDialogPageContainer container = DialogPageContainer;
			if (dialogPage != null)
			{
				dialogPage.PageContainer = container;
				dialogPage.PageNodeInternal = this;
			}
		}

		/// <summary>
		/// Unlinks the node from its parent; a shared page instance is released.
		/// </summary>
		internal void Detach()
		{
			CyDialogPageContainer container = DialogPageContainer;
			if (container != null && sharedPageType != null && SharedPageInstance != null)
			{
				container.FreeSharedPageInstance(sharedPageType);
				SharedPageInstance = null;
			}
			if (dialogPage != null)
			{
				if (container != null)
					container.Controls.Remove(dialogPage);
				dialogPage.PageNodeInternal = null;
				dialogPage.PageContainer = null;
			}
			parent = null;
		}

		public override string ToString()
		{
			return text;
		}
	}
}
