/*
 * Typed enumerator over BaseOpeningContour items: MoveNext advances, Current reads, Reset
 * restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseOpeningContourEnumerator
	{
		Torvolio.CaltaRa.Elements.BaseOpeningContour Current { get; }

		bool MoveNext();

		void Reset();
	}
}
