/*
 * Typed enumerator over BaseOpening items: MoveNext advances, Current reads, Reset restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseOpeningEnumerator
	{
		Torvolio.CaltaRa.Elements.BaseOpening Current { get; }

		bool MoveNext();

		void Reset();
	}
}
