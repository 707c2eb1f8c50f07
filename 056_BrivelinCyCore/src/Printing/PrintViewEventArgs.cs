using System;

namespace Torvolio.CyCore.Printing
{
	/// <summary>
	/// A view is about to be printed; a handler that prints it its own way (or forbids it) sets
	/// <see cref="returnValueAbort"/>.
	/// </summary>
	public class PrintViewEventArgs : EventArgs
	{
		private readonly PrintDocument printDocument;
		private readonly IViewMap viewMap;

		/// <summary>
		/// Set by a handler: the view is not printed the usual way.
		/// </summary>
		public bool returnValueAbort;

		public PrintViewEventArgs(PrintDocument printDocument, IViewMap viewMap)
		{
			this.printDocument = printDocument;
			this.viewMap = viewMap;
		}

		public PrintDocument PrintDocument
		{
			get { return this.printDocument; }
		}

		public IViewMap ViewMap
		{
			get { return this.viewMap; }
		}
	}
}
