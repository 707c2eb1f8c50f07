using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using System;

using Torvolio.CySolid;
using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	#region BoundsIntersectionType Enum
	/// <summary>
	///  This enum defines the relation of some object's bounds to the bounds of a mutator object.
	/// </summary>
	public enum BoundsIntersectionType
	{
		/// <summary>
		///  The bounds don't intersect at all.
		/// </summary>
		None, 
		/// <summary>
		///  The bounds intersect partially
		/// </summary>
		Intersection, 
		/// <summary>
		///  The bounds completely contain the other bounds.
		/// </summary>
		Enclosure,
		// named by the solid subtractions, its own
		Enclose,
		/// <summary>The same statements of 060 Brivelin/CyAEC/Elements/BaseSolidSubtraction.cs (CheckBounds) name Intersection.</summary>
		Intersect = Intersection,
		/// <summary>None above is "The bounds don't intersect at all", and 060 Torvolio/CaltaRa/Elements/
		/// BaseOpening.cs:296 tests CheckBounds(..) != None for a mutator whose bounds meet the opening's.</summary>
		NotIntersect = None
	}
	#endregion

	#region IMutatorObject Interface
	/// <summary>
	///  This interface describes an object which is able to cut out volumes of other objects during the 3d presentation.
	/// </summary>
	public interface IMutatorObject : System.IComparable, System.ICloneable, IBaseObject
	{
		/// <summary>
		///  Checks if this mutator object should work in the context of its parent.
		/// </summary>
		bool IsObjectInScope(IMutatorTarget mutatorTarget);
		/// <summary>
		///  Gets the relation between this mutator bounds and the given ones.
		/// </summary>
		BoundsIntersectionType CheckBounds(IBounds targetBounds);
		/// <summary>
		///  Gets a solid for the cutting. This solid is completely inside the bounds of this mutator object.
		/// </summary>
		Solid GetSubtractionSolid();
		/// <summary>
		///  Gets the plane which is used to decide if objects are behind the mutator, which means they are cutout.
		/// </summary>
		Plane GetSubtractionPlane();

    }
	#endregion
}
