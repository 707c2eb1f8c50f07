/*
 * Typed enumerator over BEstate items: MoveNext advances, Current reads, Reset restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IEstateEnumerator
	{
		Torvolio.CaltaRa.Elements.Terrain.BEstate Current { get; }

		bool MoveNext();

		void Reset();
	}
}
