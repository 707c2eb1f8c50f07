/*
 * Previews a trapezoid insulation shape step by step, driven by the Step counter of a
 * ToolInsulationTrapez. At step 1 the shape runs from the first point to the pointer. At step 2
 * the pointer's distance to the first line sets the height. At step 3 a second line, from Line2.p1
 * to the pointer, is combined with the first. The outline points from V2DInsulationLine are
 * painted directly as a black polyline, and then the base cursor draws and a XOR crosshair marks
 * the pointer. The properties come straight from the tool's a_ field, so the height written here
 * lands on the tool's own object.
 */
using System;
using System.Drawing;
using Brivelin.CyCore.Cursors;
using Brivelin.CyCore.Data;
using Brivelin.CyCore.Graphics2D;
using Brivelin.CyCore.GraphNodes;
using Brivelin.CyCore.NcStruct3D.NcStruct;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.V2D;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.PrilaZo;
using Brivelin.PlugIns.Graphics2D.Tools;

namespace Brivelin.PlugIns.Graphics2D.Cursors
{
	public class CursorInsulationTrapez : Cursor
	{

		public CursorInsulationTrapez(Tool Tool)
			: base(Tool)
		{
			this.drawFlags = CursorDrawingFlags.None;

		}
		#region Property
		/// <summary>
		/// This is a hard cast, so any other tool type throws here. Because Draw reads this
		/// property before its null check, such an exception is caught and logged by Draw.
		/// </summary>
		private Line2DProperties InsulationLineProperties
		{
			get
			{
				ToolInsulationTrapez theTool = (ToolInsulationTrapez)this.tool;
				return theTool.a_;
			}
		}

		private GDIDeviationLineStyle InsulationLineStyle
		{
			get
			{
				return DrawUtil.GdiDeviationLineStyleList.GetGDIDeviationStyle(InsulationLineProperties.LineProps.PenStyle).Clone() as GDIDeviationLineStyle;
			}
		}


		#endregion



		/// <summary>
		/// Maps each world point to device coordinates and joins them with a black pen. The
		/// Graphics state is saved and restored around the drawing, and fewer than two points draw
		/// nothing.
		/// </summary>
		private void DrawPoints(Graphics graphics, Brivelin.CyCore.ViewMap2D viewMap, ToolInsulationTrapez trapezTool, Brivelin.CyMath.Vector3[] points)
		{
			System.Drawing.Drawing2D.GraphicsState state = graphics.Save();
			try
			{
				if (points.Length < 2)
					return;
				int i_ = 0;
				Point[] dcPoints = new Point[points.Length];
				foreach (var p in points)
				{
					dcPoints[i_++] = viewMap.WCtoDC(p);
				}
				graphics.DrawLines(System.Drawing.Pens.Black, dcPoints);

			}
			finally
			{
				graphics.Restore(state);
			}
		}

		public override void Draw(Graphics graphics, Brivelin.CyCore.IViewMapGeo viewMap, Brivelin.CyMath.Vector3 point)
		{

			try
			{
				Brivelin.CyCore.ViewMap2D v2 = viewMap as Brivelin.CyCore.ViewMap2D;
				if (v2 == null)
					return;
				GDIDeviationLineStyle theActualStyle = InsulationLineStyle;
				var theActualProperties = InsulationLineProperties;

				Point geometryToDc = ((Brivelin.CyCore.IViewMap)viewMap).WCtoDC(point);
				Lines3DClear();
				Line3 temp1 = null;
				ToolInsulationTrapez trapezTool = this.tool as ToolInsulationTrapez;
				if (trapezTool == null)
					return;

				// The cases below depend on how many points the tool has taken; any other step
				// draws no outline but still draws the crosshair.
				int step = trapezTool.Step;
				switch (step)
				{
					case 1: // second point
						{
							temp1 = new Line3(trapezTool.Line1.p1, trapezTool.CurrentPoint);
							// A segment shorter than 0.0001 is skipped, so nothing is previewed
							// while the pointer sits on the first point.
							if (temp1.Length < 0.0001)
								break;
							theActualStyle.CalculateScale(theActualProperties.DeviationHeight);
							Vector3[] dPoints = new V2DInsulationLine(new Line2(temp1), null, theActualProperties.LineProps,
													theActualStyle, V2DObjectBehaviorFlags.None).GetPoints3();
							DrawPoints(graphics, v2, trapezTool, dPoints);
							break;
						}

					case 2: // lineheight
						{
							temp1 = trapezTool.Line1;
							if (temp1.Length < 0.0001)
								break;
							// The distance is signed. When it is negative, the segment's endpoints
							// are swapped and its absolute value becomes the height; for example,
							// -3 gives a reversed Line1 with height 3.
							double hhh = temp1.GetDistanceTo(point);
							if (hhh < 0)
							{
								temp1 = new Line3(trapezTool.Line1.p2, trapezTool.Line1.p1);
							}
							theActualProperties.DeviationHeight = Math.Abs(hhh);
							theActualStyle.CalculateScale(theActualProperties.DeviationHeight);
							Vector3[] dPoints = new V2DInsulationLine(new Line2(temp1), null, theActualProperties.LineProps,
													theActualStyle, V2DObjectBehaviorFlags.None).GetPoints3();
							DrawPoints(graphics, v2, trapezTool, dPoints);
							break;
						}
					case 3:
						{
							if (trapezTool.Line1.Length < 0.0001)
								break;
							Line3 temp2 = new Line3(trapezTool.Line2.p1, trapezTool.CurrentPoint);
							// Until the pointer moves off Line2.p1, step 3 previews exactly like
							// step 2.
							if (temp2.Length < 0.0001)
							{
								temp1 = trapezTool.Line1;
								double hhh = temp1.GetDistanceTo(point);
								if (hhh < 0)
								{
									temp1 = new Line3(trapezTool.Line1.p2, trapezTool.Line1.p1);
								}
								theActualProperties.DeviationHeight = Math.Abs(hhh);
								theActualStyle.CalculateScale(theActualProperties.DeviationHeight);
								Vector3[] dPoints = new V2DInsulationLine(new Line2(temp1), null, theActualProperties.LineProps,
													theActualStyle, V2DObjectBehaviorFlags.None).GetPoints3();
								DrawPoints(graphics, v2, trapezTool, dPoints);
							}
							else
							{
								// The height is not recomputed here; whatever DeviationHeight the
								// tool's properties hold is used, which is the value the step 2
								// preview last wrote.
								theActualStyle.CalculateScale(theActualProperties.DeviationHeight);
								Vector3[] dPoints = new V2DInsulationLine(new Line2(trapezTool.Line1), new Line2(temp2),
													 theActualProperties.LineProps,
													theActualStyle, V2DObjectBehaviorFlags.None).GetPoints3();
								DrawPoints(graphics, v2, trapezTool, dPoints);
							}
							break;
						}

				}

				// The line buffer was cleared above and nothing here adds to it, so the base draw
				// adds no insulation lines; the outline came from DrawPoints.
				base.Draw(graphics, viewMap, Vector3.zeroVector);
				using (GdiXorDrawing cursor = new GdiXorDrawing(graphics, this.lineWidth, this.lineColor))
				{
					// The crosshair is two 20-pixel XOR strokes centred on the pointer.
					Point p1 = new Point(geometryToDc.X, geometryToDc.Y - 10);
					Point p2 = new Point(geometryToDc.X, geometryToDc.Y + 10);
					cursor.DrawLine(p1, p2);

					p1.X = geometryToDc.X - 10; ;
					p1.Y = geometryToDc.Y;
					p2.X = geometryToDc.X + 10; ;
					p2.Y = geometryToDc.Y;
					cursor.DrawLine(p1, p2);
				}
			}
			catch (Exception theException)
			{
				Brivelin.PrilaZo.Logging.Log(this, theException.StackTrace, Brivelin.PrilaZo.LoggingType.Error);
			}
		}
	}
}
