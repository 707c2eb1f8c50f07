/*
 * Typed enumerator over BaseTerrainShaper items: MoveNext advances, Current reads, Reset restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseTerrainShaperEnumerator
	{
		Torvolio.CaltaRa.Elements.Terrain.BaseTerrainShaper Current { get; }

		bool MoveNext();

		void Reset();
	}
}
