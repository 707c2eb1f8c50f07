/*
 * Typed enumerator over BRoom items: MoveNext advances, Current reads, Reset restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IRoomEnumerator
	{
		Torvolio.CaltaRa.Model.BRoom Current { get; }

		bool MoveNext();

		void Reset();
	}
}
