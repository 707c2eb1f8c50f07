/*
 * Typed collection contract for BaseOpeningContour items, shaped like the non-generic ICollection:
 * count, sync root, array copy and typed enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseOpeningContourCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Torvolio.CaltaRa.Elements.BaseOpeningContour[] array, int arrayIndex);

		IBaseOpeningContourEnumerator GetEnumerator();
	}
}
