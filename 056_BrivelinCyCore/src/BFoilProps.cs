using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A foil's own settings: its level above sea (the terrain's dialog shows and sets it for the
	/// terrain's foil).
	/// </summary>
	[Serializable]
	public class BFoilProps
	{
		public double LevelAboveSea { get; set; }
	}
}
