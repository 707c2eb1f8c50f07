using System.Collections.Generic;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// An object that can be shown in a front (elevation) view of its own (e.g. a facade wall):
	/// it gives the drawings and measures of its front plane.
	/// </summary>
	public interface IFrontViewRepresentable
	{
		/// <summary>
		/// The drawings of the front plane for the view manager.
		/// </summary>
		List<FrontViewDisplayItem> GetDisplayList(ViewManFrontView viewMan);

		/// <summary>
		/// The extent of the drawings (x along the front, y up).
		/// </summary>
		BBox3 DisplaySize { get; }

		/// <summary>
		/// The measures shown with the drawings.
		/// </summary>
		List<MeasureDisplayItem> MeasureDisplayList { get; }

		/// <summary>
		/// The object the drawings belong to in the view (picked and changed there).
		/// </summary>
		BaseObject InsertionObject { get; set; }

		/// <summary>
		/// The name of the front view.
		/// </summary>
		string PlaneName { get; }

		/// <summary>
		/// The foil of the front view that shows the object (null while none does).
		/// </summary>
		BViewFront2D ViewFoil { get; set; }
	}
}
