/*
 * Typed collection contract for RoofSection items, shaped like the non-generic ICollection: count,
 * sync root, array copy and enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Elements.Roof
{
    public interface IRoofSectionCollection
    {
        int Count { get; }

        bool IsSynchronized { get; }

        object SyncRoot { get; }

        void CopyTo(RoofSection[] array, int arrayIndex);

        IRoofSectionEnumerator GetEnumerator();
    }
}
