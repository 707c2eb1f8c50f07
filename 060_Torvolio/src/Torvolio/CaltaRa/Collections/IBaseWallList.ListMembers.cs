/*
 * Indexed, mutable list of BaseWall items that adds IList-style members to the collection
 * contract. The interface is declared partial, so other files may add members to the same
 * interface. Add returns an int.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public partial interface IBaseWallList : IBaseWallCollection
	{
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }

		Torvolio.CaltaRa.Elements.BaseWall this[int index] { get; set; }

		int Add(Torvolio.CaltaRa.Elements.BaseWall value);

		void Clear();

		bool Contains(Torvolio.CaltaRa.Elements.BaseWall value);

		int IndexOf(Torvolio.CaltaRa.Elements.BaseWall value);

		void Insert(int index, Torvolio.CaltaRa.Elements.BaseWall value);

		void Remove(Torvolio.CaltaRa.Elements.BaseWall value);

		void RemoveAt(int index);
	}
}
