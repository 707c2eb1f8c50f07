using System;

using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The objects of a paste that an <see cref="IDifferentPasteable"/> hands to the
	/// <see cref="Document.PasteCopiedObject"/> handlers, and the view pasted into.
	/// </summary>
	public class PasteObjectEventArgs : EventArgs
	{
		private readonly BaseObjectCollList sender;

		public PasteObjectEventArgs(BaseObjectCollList objects)
		{
			this.sender = objects;
		}

		/// <summary>
		/// The pasted objects (copies of the copy buffer).
		/// </summary>
		public BaseObjectCollList Sender
		{
			get { return this.sender; }
		}

		/// <summary>
		/// The view pasted into.
		/// </summary>
		public IView ActiveView { get; set; }
	}
}
