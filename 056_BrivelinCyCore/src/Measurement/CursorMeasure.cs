using System.Drawing;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// The cursor of the measure tool (<see cref="MeasureTool"/>): a cross-wire until the first
	/// point is taken, then a rubber line from the last point to the cursor. The measure being
	/// made is shown by the tool itself.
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
			base.Draw(graphics, viewMap, point);
		}
	}
}
