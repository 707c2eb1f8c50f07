using System.Collections.Generic;

namespace Torvolio.CyGUI.Controls
{
  //===================================================
  #region IUniqueObject

	/// <summary>
	/// Every class that shall be in an UniqueObjectList must implement this interface.
	/// </summary>
	public interface IUniqueObject<T>
	{
		/// <summary>
		/// Gets or sets the identifier.
		/// </summary>
		T Identifier { get; set; }
	}

	#endregion IUniqueObject

	//===================================================
	#region UniqueObjectList

	/// <summary>
	/// Represents a strongly typed list of objects that can be accessed by index. Provides methods to search, sort, and manipulate lists.
	/// Every object in this list must implement the <see cref="IUniqueObject"/> interface.
	/// </summary>
	public class UniqueObjectList<T> : List<IUniqueObject<T>>
	{
		#region Constructors (2)

		/// <summary>
		/// Creates a list with a default capacity.
		/// </summary>
		public UniqueObjectList()
		{
		}

		/// <summary>
		/// Initializes a new instance of the UniqueObjectList class with the specified initial capacity.
		/// </summary>
		/// <param name="capacity"></param>
		public UniqueObjectList(int capacity) : base(capacity)
		{
		}

		#endregion Constructors

		#region Methods (1)

		/// <summary>
		/// Determines whether an element with the specified identifier is contained in the collection.
		/// </summary>
		/// <param name="identifier">
		/// The identifier that might be contained in the collection.
		/// </param>
		/// <returns>
		/// True if an element with the specified identifier is contained in the collection, false otherwise.
		/// </returns>
		public bool ContainsIdentifier(T identifier)
		{
			// Linear scan using Equals on each stored identifier; an element with a null
			// identifier throws here.
			foreach (IUniqueObject<T> obj in this)
			{
				if (obj.Identifier.Equals(identifier))
				{
					return true;
				}
			}
      return false;
		}

		#endregion Methods

		#region Indexers (1)

		/// <summary>
		/// Gets the element with the specified identifier.
		/// </summary>
		/// <param name="identifier">
		/// The identifier of the element to get.
		/// </param>
		/// <returns>
		/// The element with the specified identifier, or <c>null</c> if there is no element
		/// with the specified identifier.
		/// </returns>
		public IUniqueObject<T> this[T identifier]
		{
			get
			{
				// Returns the first match, so when identifiers repeat later duplicates are never
				// reached; nothing added through List methods checks uniqueness.
				foreach (IUniqueObject<T> obj in this)
				{
					if (obj.Identifier.Equals(identifier))
					{
						return obj;
					}
				}
				// Unlike the integer indexer, a missing identifier gives null instead of an
				// exception.
				return null;
			}
		}

		#endregion Indexers (1)
	}

	#endregion UniqueObjectList
}
