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
		All = TopView | SectionView | Plane,
		// the views the elements name, each its own
		Plan = 8,
		PlanView = 16,
		Top = 32,
		TopViewOnly = 64,
		TOP_VIEW_ONLY = 128,
		NonFaceView = 256,
		VIEWS_25D = 512,
		Space = 1024,
		_3D_ONLY = 2048,
	}
}
