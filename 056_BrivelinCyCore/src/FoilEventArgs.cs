/*
 * Event data naming the foil that became active: ActiveFoil and Foil return the same foil, and
 * Document is read from it.
 */
using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Tells which foil became the active foil.
	/// </summary>
	public class FoilEventArgs : EventArgs
	{
		private readonly BFoil activeFoil;

		public FoilEventArgs(BFoil activeFoil)
		{
			this.activeFoil = activeFoil;
		}

		public BFoil ActiveFoil
		{
			get { return this.activeFoil; }
		}

		public BFoil Foil
		{
			get { return this.activeFoil; }
		}

		/// <summary>
		/// Null when no foil was given.
		/// </summary>
		public Document Document
		{
			get { return this.activeFoil != null ? this.activeFoil.Document : null; }
		}
	}
}
