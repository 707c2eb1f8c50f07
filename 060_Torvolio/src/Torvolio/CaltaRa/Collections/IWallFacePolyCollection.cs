/*
 * Typed collection contract for WallFacePoly items: a count, synchronization flags, array copy and
 * a typed enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IWallFacePolyCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Torvolio.CaltaRa.Elements.Wall.WallFacePoly[] array, int arrayIndex);

		IWallFacePolyEnumerator GetEnumerator();
	}
}
