using System;
using Torvolio.CyCore.UndoRedo;
namespace Torvolio.CyCore.UndoRedo
{
    /**********************************************************************/

    public class UndoManagerEventArgs : System.EventArgs
	{
        /// <summary>
        /// Holds the values passed in at construction; no setter is shown, so they cannot be
        /// changed afterwards.
        /// </summary>
        private BaseObject sender;
		private UndoManager.UndoType descr;
		private object data;

		public UndoManagerEventArgs(BaseObject sender, UndoManager.UndoType description, object data)
		{
			this.sender = sender;
			this.descr = description;
			this.data = data;
		}
		/// <summary>
		/// Base object sender
		/// </summary>
		public BaseObject Sender
		{
			get { return sender; }
		}
		/// <summary>
		/// Undo type 
		/// </summary>
		public UndoManager.UndoType Description
		{
			get { return descr; }
		}
		/// <summary>
		/// Any additional data for an object sender, may be null
		/// </summary>
		public Object Data
		{
			get { return data; }
		}
	}
}
