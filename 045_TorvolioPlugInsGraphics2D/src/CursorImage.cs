/*
 * Draws a rubber-band preview for ImageTool in device coordinates, through a GdiXorDrawing. For
 * two-point rectangle types, it draws a rectangle from the first point to the cursor. For
 * three-point types, it draws a line after one point. After two points, it draws a rectangle whose
 * base is the first edge and whose width is the cursor's perpendicular distance from that edge.
 * Nothing is drawn for other tools or before the first point.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using System.Drawing;

namespace Torvolio.PlugIns.Graphics2D
{
	/// <summary>
	/// Cursor for DrawImage
	/// </summary>
	public class CursorImage : Cursor
	{
		/// <summary>
		/// Konstruktor
		/// </summary>
		/// <param name="Tool">Tool to indicate with cursor</param>
		public CursorImage(Tool Tool) : base(Tool)
		{
		}

		#region Draw
		/// <summary>
		/// Draw Method for DrawImageCursor
		/// </summary>
		/// <param name="graphics">Graphics to paint the cursor</param>
		/// <param name="viewMap">CurrentViewMap</param>
		/// <param name="point">Position vector in world coordinates</param>
		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			Point screenPoint = viewMap.WCtoDC(point);

			// The drawing object is disposed when the block ends.
			using(Cursor.GdiXorDrawing cursor = new Cursor.GdiXorDrawing(graphics))
			{
				ImageTool t = Tool as ImageTool;

				if(t != null && t.Count > 0 )
				{
					switch(t.Type)
					{
						case global::Torvolio.CyCore.Tools.ToolRectangle.RectType.TwoPoints:
						case global::Torvolio.CyCore.Tools.ToolRectangle.RectType.MIDDLE:
						{
							Point start = viewMap.WCtoDC(t.Points[0]);
							cursor.DrawRectangle(start, screenPoint);
						}
						
							break;
						case global::Torvolio.CyCore.Tools.ToolRectangle.RectType.ThreePoints:
						case global::Torvolio.CyCore.Tools.ToolRectangle.RectType.LOWERRIGHTUPPERLEFT:
						{
							if(t.Count == 1)
							{
								Point start = viewMap.WCtoDC(t.Points[0]);
								
								Point current = viewMap.WCtoDC(point);

								cursor.DrawLine(start, current);
							}

							if(t.Count == 2)
							{
								// Only x and y are used here, and the corners are later converted
								// with z set to 0.
								Vector2 p0 = new Vector2(t.Points[0].x, t.Points[0].y);
								Vector2 p1 = new Vector2(t.Points[1].x, t.Points[1].y);

								//current point
								Vector2 currPt = new Vector2(point.x, point.y);

								Vector2 dir = p1.Subtracted(p0);
								
								Vector2 n; 
								
										
								// The perpendicular n is chosen by the side of p0→p1 on which the
								// cursor lies.
								if(currPt.OnLeftSide(p0, p1))
								{
									n = dir.PerpendicularedRight();
								}
								else
								{
									n = dir.Perpendiculared();
								}

								n.Normalize();

								// q1 lies one unit along n from the cursor, so currPt→q1 is a line
								// perpendicular to the base edge.
								Vector2 q1 = currPt.AddedToPoint(1.0, n);
								
								// The hit is the foot of the perpendicular from the cursor. For p0
								// (0,0), p1 (4,0) and cursor (2,3), the foot is (2,0) and rad is
								// 3. The far corners are then p1 and p0 moved 3 units along −n.
								Intersection2.LineIntersectionResult result = 
                                    Intersection2.IntersectionTwoLines(p0, p1, currPt, q1);

								// Without an intersection, no rectangle is drawn for this frame.
								if(result.Hit)
								{
									double rad = currPt.Subtracted(result.IntersectionPoint).Length;

									// currPt and q1 are reused as the two far corners.
									currPt = p1.AddedToPoint(rad, n.Inverted());
									q1 = p0.AddedToPoint(rad, n.Inverted());

									// The four edges are drawn in the order p0→p1→currPt→q1→p0.
									Point start = viewMap.WCtoDC(new Vector3(p0.x, p0.y, 0.0));
									Point end = viewMap.WCtoDC(new Vector3(p1.x, p1.y, 0.0));
									cursor.DrawLine(start, end);

									start = viewMap.WCtoDC(new Vector3(p1.x, p1.y, 0.0));
									end = viewMap.WCtoDC(new Vector3(currPt.x, currPt.y, 0.0));
									cursor.DrawLine(start, end);

									start = viewMap.WCtoDC(new Vector3(currPt.x, currPt.y, 0.0));
									end = viewMap.WCtoDC(new Vector3(q1.x, q1.y, 0.0));
									cursor.DrawLine(start, end);

									start = viewMap.WCtoDC(new Vector3(q1.x, q1.y, 0.0));
									end = viewMap.WCtoDC(new Vector3(p0.x, p0.y, 0.0));
									cursor.DrawLine(start, end);
								}
							}
						}
						
							break;
						default:
							break;
					}
				}
			}
		}
		#endregion
	}
}
