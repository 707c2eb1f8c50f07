using System;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Offers the properties dialog of the selected objects to the subscribers before the document
	/// opens its own; a subscriber that shows a dialog for them sets called, gives the dialog
	/// result and lists the objects it changed.
	/// </summary>
	public class ReroutePropertiesDialogEventArgs : EventArgs
	{
		/// <summary>
		/// True once a subscriber has handled the dialog; the document then opens none.
		/// </summary>
		public bool called;

		private readonly BaseObjectCollList selectedObjects;
		private readonly BaseObjectCollList changedObjects = new BaseObjectCollList();
		private DialogResult dialogResult = DialogResult.None;

		public ReroutePropertiesDialogEventArgs(BaseObjectCollList selectedObjects)
		{
			this.selectedObjects = selectedObjects;
		}

		public BaseObjectCollList SelectedObjects
		{
			get { return this.selectedObjects; }
		}

		public BaseObjectCollList ChangedObjects
		{
			get { return this.changedObjects; }
		}

		public DialogResult DialogResult
		{
			get { return this.dialogResult; }
			set { this.dialogResult = value; }
		}
	}
}
