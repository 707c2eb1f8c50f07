using System.ComponentModel;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Tells which view is about to close; a handler may keep it open (Cancel).
	/// </summary>
	public class ViewCancelEventArgs : CancelEventArgs
	{
		private readonly IView view;

		public ViewCancelEventArgs(IView view)
		{
			this.view = view;
		}

		public IView View
		{
			get { return this.view; }
		}

		public Document Document
		{
			get { return this.view != null ? this.view.Document : null; }
		}
	}
}
