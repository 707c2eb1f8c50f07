using System.ComponentModel;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Event data of a page change in a page container: CurPageNode is the page shown when the
	/// change began (null for the first page), NewPageNode the page selected; setting Cancel in
	/// the -ing events keeps the current page.
	/// </summary>
	public class CyPageSelectionEventArgs : CancelEventArgs
	{
		private readonly CyPageNode curPageNode;
		private readonly CyPageNode newPageNode;

		public CyPageSelectionEventArgs(CyPageNode curPageNode, CyPageNode newPageNode)
		{
			this.curPageNode = curPageNode;
			this.newPageNode = newPageNode;
		}

		public CyPageNode CurPageNode
		{
			get { return curPageNode; }
		}

		public CyPageNode NewPageNode
		{
			get { return newPageNode; }
		}
	}
}
