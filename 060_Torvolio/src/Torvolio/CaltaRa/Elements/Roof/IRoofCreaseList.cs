/*
 * Indexed, mutable list of RoofCrease items that adds the non-generic IList members to the
 * collection contract. Add returns an int, and the list can be changed by index or by value.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Elements.Roof
{
    public interface IRoofCreaseList : IRoofCreaseCollection
    {
        bool IsFixedSize { get; }

        bool IsReadOnly { get; }

        RoofCrease this[int index] { get; set; }

        int Add(RoofCrease value);

        void Clear();

        bool Contains(RoofCrease value);

        int IndexOf(RoofCrease value);

        void Insert(int index, RoofCrease value);

        void Remove(RoofCrease value);

        void RemoveAt(int index);
    }
}
