using Torvolio.CyRoof;

namespace FenviVan.MelvaTix.IxreTia
{
	/// <summary>
	/// The tag of a purlin axis piece that runs across a roof surface: the roof edges the piece
	/// begins and ends on (the axis is extended to them).
	/// </summary>
	internal class tag_IxreTiaPurlinJointed
	{
		public CyRoofEdge mEdgeOnBegin;
		public CyRoofEdge mEdgeOnEnd;

		public tag_IxreTiaPurlinJointed(CyRoofEdge edgeOnBegin, CyRoofEdge edgeOnEnd)
		{
			this.mEdgeOnBegin = edgeOnBegin;
			this.mEdgeOnEnd = edgeOnEnd;
		}
	}
}
