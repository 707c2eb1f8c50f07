namespace Torvolio.CyCore
{
	/// <summary>
	/// A view manager whose view is hidden instead of closed when the user closes it (a section
	/// view stays with its section); only a hard close really closes the view.
	/// </summary>
	public interface IHideableView
	{
		/// <summary>
		/// True while the view is hidden.
		/// </summary>
		bool IsHidden { get; set; }

		/// <summary>
		/// Set before a close that must close the view and not only hide it.
		/// </summary>
		bool HardCloseView { get; set; }

		Document ViewManDoc { get; }
	}
}
