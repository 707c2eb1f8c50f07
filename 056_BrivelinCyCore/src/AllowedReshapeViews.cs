using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The views in which an object may be reshaped.
	/// </summary>
	[Flags]
	public enum AllowedReshapeViews
	{
		None = 0,
		TopView = 1,
		SectionView = 2,
		Plane = 4,
		All = TopView | SectionView | Plane
	}
}
