/*
 * Draws the preview of an evaluation line tool over the standard cursor, only in the 2D view
 * manager where the tool started. With one fixed point it draws a line from that point to the
 * tool's current point. With two, it draws the tool's smallBoarder polygon placed on the line
 * between the points. It also draws a rectangle anchored at the cursor whose width is the line
 * length and whose half height is the maximum amplitude height. Any other point count adds
 * nothing.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Brivelin.PlugIns.PsiTherm.Elements.Evaluation;


namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Summary of CursorEvaluationLine.
	/// </summary>
	internal class CursorEvaluationLine : CursorStandard
	{
		public CursorEvaluationLine(Tool tool, CursorStandard.CursorType cursorType) : base(tool, cursorType)
		{
			cursorCrossWireAlways = true;
		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			base.Draw(graphics, viewMap, point);
			try
			{
				// Evaluation line tool?
				ToolEvaluationLine ctToolEvaluation = Tool as ToolEvaluationLine;
				if (ctToolEvaluation == null)
					return;

				// View man correct?
				if (viewMap.ViewMan != ((Tool)ctToolEvaluation).StartViewMap.ViewMan)
					return;

				// View man 2d?
				ViewMap2D viewMap2D = viewMap as ViewMap2D;
				if (viewMap2D == null)
					return;
				if (!(viewMap.ViewMan is ViewMan2D))
					return;

				int numSetsOfPoints = ctToolEvaluation.Count;
				if (numSetsOfPoints == 1)
				{
					Vector2 vec1V2D = new Vector2(ctToolEvaluation.Poly[0]);
					Vector2 vec2V2D = new Vector2(((Tool)ctToolEvaluation).CurrentPoint);
					// Points closer than 1e-3 count as the same point and no line is drawn.
					if (vec1V2D.GetDistanceTo(vec2V2D) > 1e-3)
					{
						Point pt1DC = viewMap2D.ViewManCtoDC(vec1V2D);
						Point pt2DC = viewMap2D.ViewManCtoDC(vec2V2D);

						using (GdiXorDrawing gxor = new GdiXorDrawing(graphics, lineWidth, lineColor))
						{
							gxor.DrawLine(pt1DC, pt2DC);
						}
					}
				}
				else if (numSetsOfPoints == 2)
				{
					Vector2 vec1V2D = new Vector2(ctToolEvaluation.Poly[0]);
					Vector2 vec2V2D = new Vector2(ctToolEvaluation.Poly[1]);
					double distBetween = vec1V2D.GetDistanceTo(vec2V2D);
					if (distBetween > 1e-3)
					{
						// The matrix built from the two fixed points places the scale border along
						// the line.
						Matrix4 matrix = new Matrix4(Matrix34.FromTwoPoints(ctToolEvaluation.Poly[0], ctToolEvaluation.Poly[1]));
						Poly2 poly = new Poly2(ctToolEvaluation.smallBoarder);
						poly.Transform(matrix);
						for (int i = 0; i < poly.Points.Count; i++)
						{
							Point pt1DC = viewMap2D.ViewManCtoDC(poly.Points[i]);
							Point pt2DC = viewMap2D.ViewManCtoDC(poly.Points[(i + 1) % poly.Points.Count]);
							// The two-point preview uses a fixed width of 3 and magenta instead of
							// the cursor's own line settings.
							using (GdiXorDrawing gxor = new GdiXorDrawing(graphics, 3, Color.Magenta))
							{
								gxor.DrawLine(pt1DC, pt2DC);
							}
						}

						// Now draw the rectangle for the current position...
						Vector2 vec2V2DX = new Vector2(point);
						// Both sizes are clamped to at least 0.1 so the rectangle cannot collapse:
						// a line of length 2.5 with MaxAmplitudeHeight 0 gives a box from (px, py
						// - 0.1) to (px + 2.5, py + 0.1).
						double x = Math.Max(0.1, distBetween);
						double y = Math.Max(0.1, ctToolEvaluation.EvaProps.MaxAmplitudeHeight);
						poly = new Poly2();
						// Corners go lower left, lower right, upper right, upper left, so the
						// wrapping loop below draws the closed rectangle.
						bool succ = poly.AddPoint(new Vector2(vec2V2DX.x, vec2V2DX.y - y));
						succ = poly.AddPoint(new Vector2(vec2V2DX.x + x, vec2V2DX.y - y));
						succ = poly.AddPoint(new Vector2(vec2V2DX.x + x, vec2V2DX.y + y));
						succ = poly.AddPoint(new Vector2(vec2V2DX.x, vec2V2DX.y + y));

						for (int i = 0; i < poly.Points.Count; i++)
						{
							Point pt1DC = viewMap2D.ViewManCtoDC(poly.Points[i]);
							Point pt2DC = viewMap2D.ViewManCtoDC(poly.Points[(i + 1) % poly.Points.Count]);
							using (GdiXorDrawing gxor = new GdiXorDrawing(graphics, 3, Color.Magenta))
							{
								gxor.DrawLine(pt1DC, pt2DC);
							}
						}
					}
				}
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}
	}
}
