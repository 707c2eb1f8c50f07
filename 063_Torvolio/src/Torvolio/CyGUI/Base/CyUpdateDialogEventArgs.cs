using System;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Event data sent by a data object to its dialog: Target is the object the data was applied to.
	/// </summary>
	public class CyUpdateDialogEventArgs : EventArgs
	{
		private readonly object target;

		public CyUpdateDialogEventArgs()
		{
		}

		public CyUpdateDialogEventArgs(object target)
		{
			this.target = target;
		}

		public object Target
		{
			get { return target; }
		}
	}
}
