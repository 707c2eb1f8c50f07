/*
 * Typed enumerator over BStory items: MoveNext advances, Current reads, Reset restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IStoryEnumerator
	{
		Torvolio.CaltaRa.Model.BStory Current { get; }

		bool MoveNext();

		void Reset();
	}
}
