using System.Drawing;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// The cursor of the measure tool (<see cref="MeasureTool"/>): a cross-wire until the first
	/// point is taken, then a rubber line from the last point to the cursor. Once a single or
	/// automatic multi or cumulative measure has its two points (a measure of picked points: once
	/// its line is being placed), the measured points moved across to the cursor are the tool's
	/// <see cref="MeasureTool.MeasurePoints"/>: the tool takes the distance and side of the measure
	/// line from them when the line's position is clicked.
	/// </summary>
	public class CursorMeasure : CursorStandard
	{
		public CursorMeasure(MeasureTool tool)
			: base(tool, CursorType.CrossWire)
		{
		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			if (graphics == null || viewMap == null || point == null)
			{
				return;
			}
			MeasureTool measureTool = this.tool as MeasureTool;
			this.cursorType = measureTool != null && measureTool.Points.Count > 0 ?
				CursorType.RubberLine : CursorType.CrossWire;
			if (measureTool != null && (measureTool.Points.Count == 2
				&& (measureTool.Type == MeasureType.Single || measureTool.Type == MeasureType.MultiAuto || measureTool.Type == MeasureType.CumulativeAuto)
				|| measureTool.LineMoving && measureTool.Points.Count > 1))
			{
				Vector2 cursorPoint = new Vector2(point);
				Vector2 foot = new Line2(new Vector2(measureTool.Points[0]), new Vector2(measureTool.Points[measureTool.Points.Count - 1])).PerpendicularPoint(cursorPoint);
				Vector3 offset = new Vector3(cursorPoint.x - foot.x, cursorPoint.y - foot.y, 0);
				measureTool.MeasurePoints.Clear();
				foreach (Vector3 measured in measureTool.Points)
					measureTool.MeasurePoints.Add(measured + offset);
			}
			base.Draw(graphics, viewMap, point);
		}
	}
}
