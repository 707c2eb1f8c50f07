/*
 * Typed enumerator over RoofCrease items: MoveNext advances, Current reads, Reset restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Elements.Roof
{
    public interface IRoofCreaseEnumerator
    {
        RoofCrease Current { get; }

        bool MoveNext();

        void Reset();
    }
}
