/*
 * Previews an insulation (deviation) line while a rectangle tool of arrow type or an
 * insulation-line tool is collecting points, and only in a 2D view map. Each draw rebuilds the
 * preview from scratch. It builds a segment from the tool's points, turns it into a deviation line
 * from line properties and a style chosen by pen style, and copies the resulting 2D segments into
 * the cursor's 3D line buffer. The base cursor then draws that buffer, and a 20-pixel XOR
 * crosshair is drawn at the pointer. Any exception is logged with its stack trace and that frame's
 * drawing is dropped.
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

namespace Brivelin.PlugIns.Graphics2D.Cursors
{
	public class CursorInsulation : Cursor
	{

		public CursorInsulation(Tool Tool)
			: base(Tool)
		{
			this.drawFlags = CursorDrawingFlags.None;
		}
		#region Property
		/// <summary>
		/// Clones the registered BaseLine properties when they exist, otherwise creates new ones,
		/// so that DeviationHeight, which Draw sets on the result, is changed on the returned
		/// object rather than on the registered one.
		/// </summary>
		private Line2DProperties InsulationLineProperties
		{
			get
			{

				Line2DProperties baseProps = (Line2DProperties)Brivelin.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseLine), 1);
				if (baseProps != null)
					return baseProps.Clone() as Line2DProperties;
				return new Line2DProperties(Type.GetType(A.QW.L(1)), 1);
			}
		}

		/// <summary>
		/// Each read fetches the properties again, looks up the deviation style for their pen style
		/// and clones it.
		/// </summary>
		private GDIDeviationLineStyle InsulationLineStyle
		{
			get
			{
				return DrawUtil.GdiDeviationLineStyleList.GetGDIDeviationStyle(InsulationLineProperties.LineProps.PenStyle).Clone() as GDIDeviationLineStyle;
			}
		}


		#endregion
		public override void Draw(Graphics graphics, Brivelin.CyCore.IViewMapGeo viewMap, Brivelin.CyMath.Vector3 point)
		{
			try
			{
				if (!(viewMap is Brivelin.CyCore.ViewMap2D))
					return;
				// Both are read once, so the height set below and the scale calculated from it act
				// on the same objects that build the preview.
				GDIDeviationLineStyle theActualStyle = InsulationLineStyle;
				var theActualProperties = InsulationLineProperties;
				Point geometryToDc = ((Brivelin.CyCore.IViewMap)viewMap).WCtoDC(point);
				Lines3DClear();
				Line3 temp1 = null;
				if (Tool is ToolRectangle)
				{
					ToolRectangle rectTool = Tool as ToolRectangle;
					if ((rectTool != null) && (rectTool.Count > 0))
					{
						// With one point placed, the preview runs from the start point to the
						// pointer. With two points, the segment is fixed and the pointer's
						// distance to it becomes the height; a pointer 5 units off the segment
						// gives height 5.
						if (rectTool.Type == ToolRectangle.RectType.Arrow)
						{
							if (rectTool.Count == 1)
								temp1 = new Line3(rectTool.StartPoint, point);

							if (rectTool.Count == 2)
							{
								temp1 = new Line3(rectTool.StartPoint, rectTool.Points[1]);
								theActualProperties.DeviationHeight = temp1.GetDistanceTo(point);
							}
						}
					}
				}

				else if (Tool is InsulationLineTool)
				{
					InsulationLineTool dTool = Tool as InsulationLineTool;
					if (dTool.Count > 0)
					{
						temp1 = new Line3(dTool.StartPoint, dTool.CurrentPoint);
					}
				}

				if (temp1 != null)
				{
					// The scale is derived from the height before the style is handed to
					// V2DDeviationLine.
					theActualStyle.CalculateScale(theActualProperties.DeviationHeight);
					V2DDeviationLine temp = new V2DDeviationLine(new Line2(temp1), theActualProperties.LineProps,
												   theActualStyle, V2DObjectBehaviorFlags.None);
					temp.Visible = true; ;

					Line2List lines = temp.GetLines();

					if (lines != null)
					{
						Line3List temp2 = new Line3List();
						foreach (var line in lines)
						{
							temp2.Add(new Line3(line));
						}

						foreach (var line in temp2)
						{
							this.Lines3DAddLine(line);
						}
					}
				}
				// The buffer filled above is drawn by the base class, which is passed a zero
				// vector rather than the pointer position.
				base.Draw(graphics, viewMap, Vector3.zeroVector);
				using (GdiXorDrawing cursor = new GdiXorDrawing(graphics, this.lineWidth, this.lineColor))
				{
					// The crosshair is two 20-pixel strokes centred on the pointer in device
					// coordinates, vertical first and then horizontal.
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
