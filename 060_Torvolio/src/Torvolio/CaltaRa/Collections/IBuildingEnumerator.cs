/*
 * Typed enumerator over BBuilding items: MoveNext advances, Current reads, Reset restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBuildingEnumerator
	{
		Torvolio.CaltaRa.Model.BBuilding Current { get; }

		bool MoveNext();

		void Reset();
	}
}
