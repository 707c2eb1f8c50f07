/*
 * Typed enumerator over WallFacePoly items: MoveNext advances, Current reads, Reset restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IWallFacePolyEnumerator
	{
		Torvolio.CaltaRa.Elements.Wall.WallFacePoly Current { get; }

		bool MoveNext();

		void Reset();
	}
}
