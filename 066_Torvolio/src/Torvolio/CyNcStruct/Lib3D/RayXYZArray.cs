using System.Collections;
using System.Collections.Generic;
using Torvolio.CyMath;

namespace Torvolio.CyNcStruct.Lib3D
{
	/// <summary>
	/// 	 class contains a list of rays.
	/// </summary>
	public class RayXYZArray
	{
		ArrayList ds = null;

		/// <summary>
		/// 	 CyNcStruct.Lib3D.RayXYZArray Konstruktor.
		/// </summary>
		public RayXYZArray() { ds = new ArrayList(); }

		/// <summary>
		/// 	 sortieren in Richtung X.
		/// </summary>
		/// <param name="raysIN">- sortierte Strahlen.</param>
		/// <returns></returns>
		public static RayXYZArray SortX(RayXYZArray raysIN)
		{
			// The result holds the same ray objects as raysIN, so the swaps below change the
			// input's rays too; only the list order of raysIN stays as it was.
			RayXYZArray raysOut = new RayXYZArray();
			raysOut.AddRange(raysIN);
			int INCR, i, j;
			int N = raysIN.Rays.Count;
			// Shell sort with gaps N/2, N/4 … 1; it is not stable, so rays with equal Org.x may
			// change order. With fewer than two rays no gap is above zero and the copy comes back
			// unchanged.
			for (INCR = N / 2; INCR > 0; INCR /= 2)
			{     // dkln_Shell_Sort //
				for (i = INCR; i < N; i++)
					for (j = i - INCR; j >= 0 && raysOut.Item(j).Org.x > raysOut.Item(j + INCR).Org.x; j -= INCR)
					{
						RayXYZ r = raysOut.Item(j);
						RayXYZ rn = raysOut.Item(j+INCR);
						// Swapping copies values through a temporary ray instead of exchanging
						// list slots, so each list position keeps the same ray object while its
						// contents change.
						RayXYZ rd = new RayXYZ(r);
						r.CopyValuesFrom(rn);
						rn.CopyValuesFrom(rd);
					}
			}
			return raysOut;
		}

		/// <summary>
		/// 	 Anzahl
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		public int Count { get { return ds.Count; } }

		/// <summary>
		/// 	 Zugriff numerisch.
		/// </summary>
		/// <param name="i"></param>
		/// <returns></returns>
		public RayXYZ Item(int i) { return ds[i] as RayXYZ; }

		/// <summary>
		/// 	 hinzufügen.
		/// </summary>
		/// <param name="r"></param>
		public void Add(RayXYZ r) { ds.Add(r); }

		/// <summary>
		/// 	 Bereich hinzufügen.
		/// </summary>
		/// <param name="rays">- Bereich.</param>
		public void AddRange(RayXYZArray rays) { ds.AddRange(rays.ds); }

		/// <summary>
		/// 	 Zugriff Systemebene
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		public ArrayList Rays { get { return ds; } }

	}
}
