/*
 * Typed enumerator over RoofSection items: MoveNext advances, Current reads, Reset restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Elements.Roof
{
    public interface IRoofSectionEnumerator
    {
        RoofSection Current { get; }

        bool MoveNext();

        void Reset();
    }
}
