using System;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Stands for parts of objects that the view visibilities switch on and off as sub types of
	/// their own (shutters, lintels... of openings): it names the kinds of objects that own the
	/// parts, how many sub types it has and in which views they can be switched.
	/// </summary>
	public abstract class VisibilityHelperObject
	{
		/// <summary>
		/// The number of sub types (one visibility flag each).
		/// </summary>
		public abstract int SubTypesCount { get; }

		/// <summary>
		/// The kinds of objects whose parts the sub types are.
		/// </summary>
		public abstract TypeList GetParentTypes();

		/// <summary>
		/// Whether the sub types can be switched in top views.
		/// </summary>
		public abstract bool VisibleInTopView();

		/// <summary>
		/// Whether the sub types can be switched in view managers of the given type.
		/// </summary>
		public abstract bool IsVisible(Type viewManType);

		/// <summary>
		/// Shows or hides the parts of the object in the view manager.
		/// </summary>
		protected abstract void ChangeVisibility(ViewMan viewMan, BaseObject baseObject, bool visible);
	}
}
