using System;
using System.Collections;
using System.Drawing;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// The child nodes of a page node. Adding a node links it and its page to the container of the
	/// owning node, which then shows it (list item or tree node); removing unlinks it.
	/// </summary>
	public class CyPageNodeCollection : IEnumerable
	{
		private readonly CyPageNode owner;
		private readonly ArrayList nodes = new ArrayList();

		public CyPageNodeCollection(CyPageNode owner)
		{
			this.owner = owner;
		}

		/// <summary>
		/// The node that owns this collection.
		/// </summary>
		public CyPageNode Parent
		{
			get { return owner; }
		}

		public int Count
		{
			get { return nodes.Count; }
		}

		public CyPageNode this[int index]
		{
			get { return (CyPageNode)nodes[index]; }
		}

		public IEnumerator GetEnumerator()
		{
			return nodes.GetEnumerator();
		}

		public bool Contains(CyPageNode pageNode)
		{
			return pageNode != null && nodes.Contains(pageNode);
		}

		public int IndexOf(CyPageNode pageNode)
		{
			return nodes.IndexOf(pageNode);
		}

		public CyPageNode Add(CyDialogPage dialogPage)
		{
			return Add(dialogPage, -1, null, null, null, null);
		}

		public CyPageNode Add(CyDialogPage dialogPage, int index, Image listImage, Image treeImage)
		{
			return Add(dialogPage, index, listImage, null, treeImage, null);
		}

		/// <summary>
		/// Adds a page at index (-1 or out of range: at the end); images given here replace the
		/// page's own.
		/// </summary>
		public CyPageNode Add(CyDialogPage dialogPage, int index, Image listImage, Image listSelectedImage, Image treeImage, Image treeSelectedImage)
		{
			if (dialogPage == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("dialogPage");
			CyPageNode pageNode = new CyPageNode(dialogPage);
			if (listImage != null)
				pageNode.ListImage = listImage;
			if (listSelectedImage != null)
				pageNode.ListSelectedImage = listSelectedImage;
			if (treeImage != null)
				pageNode.TreeImage = treeImage;
			if (treeSelectedImage != null)
				pageNode.TreeSelectedImage = treeSelectedImage;
			Insert(index, pageNode);
			return pageNode;
		}

		public CyPageNode Add(CyPageNode pageNode)
		{
			Insert(-1, pageNode);
			return pageNode;
		}

		public void AddRange(CyPageNodeCollection pageNodes)
		{
			if (pageNodes == null)
				return;
			foreach (CyPageNode pageNode in new ArrayList(pageNodes.nodes))
				if (!Contains(pageNode))
					Add(pageNode);
		}

		private void Insert(int index, CyPageNode pageNode)
		{
			if (pageNode == null)
				throw new Torvolio.PrilaZo.BaseArgumentNullException("pageNode");
			if (index < 0 || index > nodes.Count)
				index = nodes.Count;
			nodes.Insert(index, pageNode);
			pageNode.Attach(owner);
			CyDialogPageContainer container = owner.DialogPageContainer;
			if (container != null && !container.IsWorking)
				container.CyDialogPageContainer_AddParentTabStop(owner, pageNode);
		}

		public void Remove(CyPageNode pageNode)
		{
			if (!Contains(pageNode))
				return;
			foreach (CyPageNode child in new ArrayList(pageNode.PageNodes.nodes))
				pageNode.PageNodes.Remove(child);
			CyDialogPageContainer container = owner.DialogPageContainer;
			if (container != null)
				container.CyDialogPageContainer_DeleteTabStop(pageNode);
			nodes.Remove(pageNode);
			pageNode.Detach();
		}

		public void Clear()
		{
			foreach (CyPageNode pageNode in new ArrayList(nodes))
				Remove(pageNode);
		}
	}
}
