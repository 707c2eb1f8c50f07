/*
 * Typed enumerator over BaseWall items: MoveNext advances, Current reads, Reset restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseWallEnumerator
	{
		Torvolio.CaltaRa.Elements.BaseWall Current { get; }

		bool MoveNext();

		void Reset();
	}
}
