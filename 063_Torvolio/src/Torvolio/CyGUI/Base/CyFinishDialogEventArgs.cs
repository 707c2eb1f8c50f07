using System;
using System.Collections;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Event data of the closing dialog: its data objects like CyInitDialogEventArgs, the result the
	/// user chose (OK applies the data, Cancel drops it) and Cancel to keep the dialog open.
	/// </summary>
	public class CyFinishDialogEventArgs : CyInitDialogEventArgs
	{
		private DialogResult result;
		private bool cancel;

		/// <summary>
		/// Finishing without data (a dialog that edits no data object).
		/// </summary>
		public CyFinishDialogEventArgs(DialogResult result) : base((CyDialogData)null)
		{
			this.result = result;
		}

		public CyFinishDialogEventArgs(CyDialogData data, DialogResult result) : base(data)
		{
			this.result = result;
		}

		public CyFinishDialogEventArgs(IList dataList, DialogResult result) : base(dataList)
		{
			this.result = result;
		}

		public CyFinishDialogEventArgs(IList dataList, IList dataLists, DialogResult result) : base(dataList, dataLists)
		{
			this.result = result;
		}

		public DialogResult Result
		{
			get { return result; }
			set { result = value; }
		}

		/// <summary>
		/// Set by a handler of FinishingDialog to keep the dialog open.
		/// </summary>
		public bool Cancel
		{
			get { return cancel; }
			set { cancel = value; }
		}
	}
}
