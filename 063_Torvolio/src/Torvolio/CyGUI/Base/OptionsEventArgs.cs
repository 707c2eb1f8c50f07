using System;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Event data of a dialog option changed in the options window: the grid item and its former value.
	/// </summary>
	public class OptionsEventArgs : EventArgs
	{
		private readonly GridItem changedItem;
		private readonly object oldValue;

		public OptionsEventArgs(GridItem changedItem, object oldValue)
		{
			this.changedItem = changedItem;
			this.oldValue = oldValue;
		}

		public GridItem ChangedItem
		{
			get { return changedItem; }
		}

		public object OldValue
		{
			get { return oldValue; }
		}

		/// <summary>
		/// Name of the changed option.
		/// </summary>
		public string Name
		{
			get { return changedItem != null ? changedItem.Label : null; }
		}

		public object NewValue
		{
			get { return changedItem != null ? changedItem.Value : null; }
		}
	}
}
