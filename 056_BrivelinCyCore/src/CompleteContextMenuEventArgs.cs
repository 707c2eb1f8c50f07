using System;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Asks the subscribers for entries of the selected objects' context menu: first when the menu
	/// starts (init), then for the entries appended at its end (createItem), which they add to
	/// <see cref="CustomTaskList"/>.
	/// </summary>
	public class CompleteContextMenuEventArgs : EventArgs
	{
		public enum ContextMenuType
		{
			init,
			createItem
		}

		private readonly ContextMenuType menuType;
		private readonly CustomTaskList customTaskList;

		public CompleteContextMenuEventArgs(ContextMenuType menuType)
		{
			this.menuType = menuType;
			this.customTaskList = new CustomTaskList();
		}

		public ContextMenuType MenuType
		{
			get { return this.menuType; }
		}

		public CustomTaskList CustomTaskList
		{
			get { return this.customTaskList; }
		}
	}
}
