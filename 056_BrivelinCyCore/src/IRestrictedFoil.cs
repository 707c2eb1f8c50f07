using System;
using System.Collections.Generic;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A foil that may only be made current in views of some view manager types.
	/// </summary>
	public interface IRestrictedFoil
	{
		/// <summary>
		/// The view manager types in whose views the foil may be used.
		/// </summary>
		ICollection<Type> AllowedViewMans { get; }
	}
}
