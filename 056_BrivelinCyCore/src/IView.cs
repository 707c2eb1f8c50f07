using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A window (or control) that shows a document through a view map: the 2D/3D views of the main
	/// window and the preview controls of the plug-ins.
	/// </summary>
	public interface IView
	{
		/// <summary>
		/// The identity of the view (kept when the document is saved).
		/// </summary>
		Guid ViewGuid { get; }

		/// <summary>
		/// True for views that draw the model (2D/3D), false for lists and reports.
		/// </summary>
		bool IsGraphicView { get; }

		Document Document { get; set; }

		/// <summary>
		/// The foil new objects of this view are put on.
		/// </summary>
		BFoil ActiveFoil { get; set; }

		IViewMap ViewMap { get; set; }

		string ViewName { get; set; }

		/// <summary>
		/// The stored window position and size; null for views that keep none.
		/// </summary>
		ICyPersistFormProps FormProps { get; }

		/// <summary>
		/// The timer of the view (zooming, hovering); null for views without one.
		/// </summary>
		Timer FormTimer { get; }

		ViewMapHookDelegate ViewMapHook { set; }
	}
}
