using System;
using System.Collections;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Event data of the dialog's and its pages' initialisation: the (cloned) data object the dialog
	/// edits, or the list of data objects of one dialog object, plus the lists of its fellow objects.
	/// </summary>
	public class CyInitDialogEventArgs : EventArgs
	{
		private readonly CyDialogData data;
		private readonly IList dataList;
		private readonly IList dataLists;

		public CyInitDialogEventArgs(CyDialogData data)
		{
			this.data = data;
		}

		public CyInitDialogEventArgs(IList dataList)
		{
			this.dataList = dataList;
		}

		public CyInitDialogEventArgs(IList dataList, IList dataLists)
		{
			this.dataList = dataList;
			this.dataLists = dataLists;
		}

		public CyDialogData Data
		{
			get { return data; }
		}

		public IList DataList
		{
			get { return dataList; }
		}

		/// <summary>
		/// One list of data objects per fellow object (an entry may be null).
		/// </summary>
		public IList DataLists
		{
			get { return dataLists; }
		}
	}
}
