using Torvolio.CyMath;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// The measure tool measuring only along x (horizontal) or along y (vertical): every measured
	/// point after the first is moved onto the x line or the y line of the first one, so the
	/// measure gives the distance in that direction; the point that places the measure line is taken
	/// as given.
	/// </summary>
	public class MeasureToolOriented : MeasureTool
	{
		public enum Orientation
		{
			Horizontal,
			Vertical
		}

		private readonly Orientation orientation;

		public MeasureToolOriented(Document doc, BFoil foil, string undoText, int nPoints, MeasureType measureType, Orientation orientation)
			: base(doc, foil, undoText, null, nPoints, measureType)
		{
			this.orientation = orientation;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			// the single measure takes its line position as the third point; the chains of points
			// keep Count at 1 while points are picked
			bool measuredPoint = this.Count == 1 && this.Points.Count > 0 && !this.LineMoving;
			if (measuredPoint && point != null)
			{
				point = new Vector3(point);
				if (this.orientation == Orientation.Horizontal)
				{
					point.y = this.Points[0].y;
				}
				else
				{
					point.x = this.Points[0].x;
				}
			}
			return base.TransferPoint(point);
		}
	}
}
