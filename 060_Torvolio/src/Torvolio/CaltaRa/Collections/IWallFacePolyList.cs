/*
 * Indexed, mutable list of WallFacePoly items that adds the non-generic IList members to the
 * collection contract, typed to WallFacePoly. Add returns an int, and the list can be changed by
 * index or by value. IsFixedSize and IsReadOnly are exposed for callers.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IWallFacePolyList : IWallFacePolyCollection
	{
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }

		Torvolio.CaltaRa.Elements.Wall.WallFacePoly this[int index] { get; set; }

		int Add(Torvolio.CaltaRa.Elements.Wall.WallFacePoly value);

		void Clear();

		bool Contains(Torvolio.CaltaRa.Elements.Wall.WallFacePoly value);

		int IndexOf(Torvolio.CaltaRa.Elements.Wall.WallFacePoly value);

		void Insert(int index, Torvolio.CaltaRa.Elements.Wall.WallFacePoly value);

		void Remove(Torvolio.CaltaRa.Elements.Wall.WallFacePoly value);

		void RemoveAt(int index);
	}
}
