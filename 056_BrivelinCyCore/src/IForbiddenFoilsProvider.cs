using System;
using System.Collections.Generic;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that must not be moved to foils of certain types.
	/// </summary>
	public interface IForbiddenFoilsProvider
	{
		/// <summary>
		/// The foil types the object must not be moved to.
		/// </summary>
		List<Type> ForbiddenFoils { get; }
	}
}
