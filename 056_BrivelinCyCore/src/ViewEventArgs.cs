using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Tells which view was created, activated, closed or changed its visibility.
	/// </summary>
	public class ViewEventArgs : EventArgs
	{
		private readonly IView view;

		public ViewEventArgs(IView view)
		{
			this.view = view;
		}

		public IView View
		{
			get { return this.view; }
		}

		/// <summary>
		/// The document the view shows.
		/// </summary>
		public Document Document
		{
			get { return this.view != null ? this.view.Document : null; }
		}
	}
}
