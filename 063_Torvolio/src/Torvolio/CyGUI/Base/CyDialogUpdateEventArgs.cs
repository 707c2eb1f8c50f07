using System;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Event data of a dialog's UI update; SelectedPageNode is the page just activated, or null
	/// for the page the container has selected.
	/// </summary>
	public class CyDialogUpdateEventArgs : EventArgs
	{
		private readonly CyPageNode selectedPageNode;

		public CyDialogUpdateEventArgs()
		{
		}

		public CyDialogUpdateEventArgs(CyPageNode selectedPageNode)
		{
			this.selectedPageNode = selectedPageNode;
		}

		public CyPageNode SelectedPageNode
		{
			get { return selectedPageNode; }
		}
	}
}
