/*
 * Typed collection contract for RoofCrease items, shaped like the non-generic ICollection: count,
 * sync root, array copy and enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Elements.Roof
{
    public interface IRoofCreaseCollection
    {
        int Count { get; }

        bool IsSynchronized { get; }

        object SyncRoot { get; }

        void CopyTo(RoofCrease[] array, int arrayIndex);

        IRoofCreaseEnumerator GetEnumerator();
    }
}
