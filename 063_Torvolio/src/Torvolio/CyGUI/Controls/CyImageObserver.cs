using System;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Watches the rebuilding of a list view's items: while the items are rebuilt the list view
	/// does not redraw; afterwards it is drawn once with the new items and their images.
	/// </summary>
	public class CyImageObserver : IDisposable
	{
		private ListView listView;
		private int rebuildDepth;

		public CyImageObserver(ListView listView)
		{
			if (listView == null)
				throw new ArgumentNullException("listView");
			this.listView = listView;
		}

		public void InitializeBeforeRebuildListView()
		{
			if (listView == null)
				return;
			if (rebuildDepth++ == 0)
				listView.BeginUpdate();
		}

		public void StartAfterRebuildListView()
		{
			if (listView == null || rebuildDepth == 0)
				return;
			if (--rebuildDepth == 0)
			{
				listView.EndUpdate();
				listView.Invalidate();
			}
		}

		public void Dispose()
		{
			if (listView != null && rebuildDepth > 0 && !listView.IsDisposed)
				listView.EndUpdate();
			rebuildDepth = 0;
			listView = null;
		}
	}
}
