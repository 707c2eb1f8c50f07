/*
 * Indexed, mutable list of RoofSection items that adds the non-generic IList members to the
 * collection contract. Add returns an int, and the list can be changed by index or by value.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Elements.Roof
{
    public interface IRoofSectionList : IRoofSectionCollection
    {
        bool IsFixedSize { get; }

        bool IsReadOnly { get; }

        RoofSection this[int index] { get; set; }

        int Add(RoofSection value);

        void Clear();

        bool Contains(RoofSection value);

        int IndexOf(RoofSection value);

        void Insert(int index, RoofSection value);

        void Remove(RoofSection value);

        void RemoveAt(int index);
    }
}
