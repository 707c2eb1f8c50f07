using System;
using System.Collections;
using System.Collections.Generic;

namespace Torvolio.CyCore.Views
{
	/// <summary>
	/// A list of views, each marked chosen or not (e.g. the views a document publication takes).
	/// </summary>
	public class ViewSelectionList : IEnumerable
	{
		private readonly List<IView> views = new List<IView>();
		private readonly List<bool> selected = new List<bool>();

		public ViewSelectionList()
		{
		}

		/// <summary>
		/// The views of the document, all chosen.
		/// </summary>
		public ViewSelectionList(Document document)
		{
			if (document != null && document.Views != null)
			{
				foreach (IView view in document.Views)
				{
					Add(view, true);
				}
			}
		}

		public ViewSelectionList(ViewSelectionList source)
		{
			CopyValuesFrom(source);
		}

		public int Count
		{
			get { return this.views.Count; }
		}

		public IView this[int index]
		{
			get { return this.views[index]; }
		}

		/// <summary>
		/// The chosen views, in list order.
		/// </summary>
		public List<IView> SelectedViews
		{
			get
			{
				List<IView> result = new List<IView>();
				for (int i = 0; i < this.views.Count; i++)
				{
					if (this.selected[i])
					{
						result.Add(this.views[i]);
					}
				}
				return result;
			}
		}

		public int Add(IView view, bool isSelected)
		{
			this.views.Add(view);
			this.selected.Add(isSelected);
			return this.views.Count - 1;
		}

		public void Clear()
		{
			this.views.Clear();
			this.selected.Clear();
		}

		public bool IsSelected(int index)
		{
			return this.selected[index];
		}

		public void SetSelected(int index, bool isSelected)
		{
			this.selected[index] = isSelected;
		}

		/// <summary>
		/// Takes the views and marks of the source (an empty list for null).
		/// </summary>
		public void CopyValuesFrom(ViewSelectionList source)
		{
			if (source == this)
			{
				return;
			}
			Clear();
			if (source == null)
			{
				return;
			}
			this.views.AddRange(source.views);
			this.selected.AddRange(source.selected);
		}

		public IEnumerator GetEnumerator()
		{
			return this.views.GetEnumerator();
		}
	}
}
