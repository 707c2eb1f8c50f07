using System;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// A page of which a page container holds one instance for all nodes of its type; when one of
	/// these nodes is selected the page shows that node's data object.
	/// </summary>
	public class CySharedDialogPage : CyUserDialogPage
	{
		private CyPageNode currentPageNode;

		/// <summary>
		/// The node whose data the page shows now.
		/// </summary>
		public CyPageNode CurrentPageNode
		{
			get { return currentPageNode; }
		}

		/// <summary>
		/// The page now stands for pageNode: the controls of the node it showed before are written
		/// into that node's data, then the page shows the data of pageNode.
		/// </summary>
		public virtual void OnPageInstanceChanged(CyPageNode pageNode)
		{
			if (pageNode == currentPageNode)
				return;
			if (currentPageNode != null && Data != null)
				UpdateData();
			currentPageNode = pageNode;
			SetDataReference(pageNode != null ? pageNode.DataObject : null);
			if (Data != null)
				UpdateDialogData(false);
		}
	}
}
