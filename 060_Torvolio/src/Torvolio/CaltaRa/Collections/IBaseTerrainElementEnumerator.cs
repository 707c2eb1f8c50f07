/*
 * Typed enumerator over BaseTerrainElement items: MoveNext advances, Current reads, Reset
 * restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseTerrainElementEnumerator
	{
		Torvolio.CaltaRa.Elements.Terrain.BaseTerrainElement Current { get; }

		bool MoveNext();

		void Reset();
	}
}
