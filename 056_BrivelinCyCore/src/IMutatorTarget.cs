using System;
using System.Collections.Generic;

using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore
{
    /// <summary>
	///  Declares an interface for objects which can be used as target for mutator objects. Objects of this type are the only ones 
	///  whose content can be cut off during 3d presentation.
	/// </summary>
	public interface IMutatorTarget : System.IComparable, System.ICloneable, IBaseObject
	{
		/// <summary>
		///  Gets a list of all mutator objects which are referenced by this object.
		/// </summary>
		IList<IMutatorObject> MutatorReferences { get; }
		/// <summary>
		///  Adds a reference to the given mutator.
		/// </summary>
		void AddMutatorReference( IMutatorObject mutatorObject );
		/// <summary>
		///  Removes a reference to the given mutator.
		/// </summary>
		void RemoveMutatorReference( IMutatorObject mutatorObject );
		/// <summary>
		///  Gets/Sets the state of the object. It reflects wether the geometry of the whole scene has been recalculated according to
		///  the position of this object and all mutator objects etc.
		/// </summary>
		bool HasBeenMutated { get; set; }
		/// <summary>
		///  Does the actual mutation over all positions the same geometric object has, cutting out the volumes which are no longer
		///  to be displayed.
		/// </summary>
		void DoMutation();
		/// <summary>
		///  Resets the geometry of this object so that it's ready for cuttung.
		/// </summary>
		void RebuildForMutation();
		/// <summary>
		///  Gets the bounding box of the object.
		/// </summary>
		IBounds GetBounds();

		/// <summary>
		///  Gets a bool value which reflects if this object is totally invisible in the context of its MutatorReferences.
		/// </summary>
		bool IsInvisibleByMutator();
		/// <summary>
		///  Gets a bool value which reflects if this object is intersected by the surface of a mutator in the context of it's
		///  MutatorReferences.
		/// </summary>
		bool IsIntersectedByMutator();
    }
}
