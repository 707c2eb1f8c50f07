using System;

namespace Torvolio.CyCore.Controls
{
	#region ObjectScopeType Enum
	/// <summary>
	///  This enum defines the types of scopes an object could have. For a wall it may be, that it mutates objects only on the
	///  same side or all sides of the foil it is located at. Or it may mutate objects on all foils in the greenhouse, which means
	///  the mutator has a global scope for mutation. An object may also have a scope with user defined content. For a low or high
	///  window is may make sense to define a separate list of affected opposite walls.
	/// </summary>
	public enum ObjectScopeType
	{
		/// <summary>
		///  The object has effect only on other objects that are on the same side of the foil as it is itself.
		/// </summary>
		OwnerFoil,
		/// <summary>
		///  The objects affects all other objects in the greenhouse. 
		/// </summary>
		AllFoils,
		/// <summary>
		///  The object affects all other objects which are part of its mutation group. The programm user can decide which objects
		///  are part of the group and which ones should not be mutated.
		/// </summary>
		ChosenFoils,
		// named by the solid subtraction's properties (060 SolidSubtractionProperties.cs), each its own
		Self,
		All
	}
	#endregion
}
