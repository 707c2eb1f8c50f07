using System;

using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that is pasted in its own way (its plug-in places it with a tool) instead of
	/// being inserted where it was copied.
	/// </summary>
	public interface IDifferentPasteable
	{
		/// <summary>
		/// Whether the pasted objects (this object first, then the objects copied with it) are
		/// pasted in the object's own way; then args holds them for the paste handlers.
		/// </summary>
		bool CheckChildren(BaseObjectCollList objects, out PasteObjectEventArgs args);
	}
}
