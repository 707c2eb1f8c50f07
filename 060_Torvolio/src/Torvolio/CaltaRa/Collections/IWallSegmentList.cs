/*
 * Indexed, mutable list of WallSegment items that adds the non-generic IList members to the
 * collection contract, typed to WallSegment. Add returns an int, and the list can be changed by
 * index or by value. IsFixedSize and IsReadOnly are exposed for callers.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IWallSegmentList : IWallSegmentCollection
	{
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }

		Torvolio.CaltaRa.Elements.Wall.WallSegment this[int index] { get; set; }

		int Add(Torvolio.CaltaRa.Elements.Wall.WallSegment value);

		void Clear();

		bool Contains(Torvolio.CaltaRa.Elements.Wall.WallSegment value);

		int IndexOf(Torvolio.CaltaRa.Elements.Wall.WallSegment value);

		void Insert(int index, Torvolio.CaltaRa.Elements.Wall.WallSegment value);

		void Remove(Torvolio.CaltaRa.Elements.Wall.WallSegment value);

		void RemoveAt(int index);
	}
}
