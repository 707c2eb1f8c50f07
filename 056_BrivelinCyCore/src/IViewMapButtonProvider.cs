using System;
using System.Collections.Generic;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that shows <see cref="ViewMapButton"/>s in the views to be changed directly.
	/// </summary>
	public interface IViewMapButtonProvider
	{
		/// <summary>
		/// The buttons the object shows now.
		/// </summary>
		List<ViewMapButton> ChangeButtons { get; }

		/// <summary>
		/// Called when one of the object's buttons is used.
		/// </summary>
		void ViewMapButtonPressed(ViewMapButton button);
	}
}
