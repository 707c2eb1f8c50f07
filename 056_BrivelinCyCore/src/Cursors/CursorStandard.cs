/*
 * Draws the standard cursor shapes on top of what the base cursor draws, chosen by cursorType.
 * Rubber modes draw a line from a two-point tool's start point, or the polyline of an N-point
 * tool's points ending at the cursor. Rectangle mode draws a box from the first point while
 * exactly one point exists. CrossWire draws only the cross. The cursorCrossWireAlways flag adds
 * the cross to the rubber and rectangle modes, and all other cursor types add nothing here.
 */
namespace Torvolio.CyCore.Cursors
{
	using System.Drawing;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.CyMath.Collections;
	using Torvolio.CyCore.Tools;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyVisu.Public;

	/// <summary>
	/// Standard cursor (cross wire, rubber line, rectangle)
	/// </summary>
	public class CursorStandard : Cursor
	{
		protected CursorType cursorType;
		/// <summary>
		/// Defaults to true, so rubber and rectangle cursors show the cross wire unless a caller
		/// turns it off through DrawCrossWireAlways.
		/// </summary>
		protected bool cursorCrossWireAlways = true;

		public CursorStandard (Tool tool, CursorType cursorType): base (tool) {
			this.cursorType = cursorType;
		}
		public override void Draw (Graphics graphics, IViewMapGeo viewMap, Vector3 point) {
			base.Draw (graphics, viewMap, point);
			Point pc = viewMap.WCtoDC (point);
			using (GdiXorDrawing gdixor = new GdiXorDrawing (graphics, this.lineWidth, this.lineColor)) {
				switch (cursorType) {
					// RubberArrow is drawn exactly like RubberLine here, without an arrowhead.
					case CursorType.RubberLine:
					case CursorType.RubberArrow:
						{
							// The two-point and N-point casts are checked independently, and a
							// tool matching both would get both drawings.
							ToolTwoPoints tT2 = this.tool as ToolTwoPoints;
							if (tT2 != null) {
								switch (tT2.State) {
									default:
										// The start point is used only once at least one point has
										// been entered.
										if (tT2.Count > 0)
										{
											Point p2 = viewMap.WCtoDC(tT2.StartPoint);
											gdixor.DrawLine (p2, pc);
										}
										break;
								}
							}
							ToolNPoints tN = this.tool as ToolNPoints;
							if (tN != null)
                            {
                                if (tN.Count > 0)
                                {
                                    // Connects consecutive points and ends at the cursor. With 3
                                    // points this draws P0-P1, P1-P2 and P2-cursor.
                                    for (int i = 0; i < tN.Count; i++)
                                    {
                                        Point p1 = viewMap.WCtoDC(tN.Points[i]);
                                        if (i == tN.Count - 1)
                                            gdixor.DrawLine(p1, pc);
                                        else
                                        {
                                            Point p2 = viewMap.WCtoDC(tN.Points[i+1]);
                                            gdixor.DrawLine(p1, p2);
                                        }
                                    }
                                }
                            }
                            if (cursorCrossWireAlways)
                                DrawCrossWire(gdixor, pc);
							break;
                        }
                    case CursorType.Rectangle:
                        {
                            ToolNPoints tN = this.tool as ToolNPoints;
                            if (tN != null)
                            {
                                // The rubber rectangle shows only while exactly one point exists;
                                // after the second point it is no longer drawn.
                                if (tN.Count == 1)
                                {
                                    Point p1 = viewMap.WCtoDC(tN.StartPoint);
                                    gdixor.DrawRectangle(p1,pc);
                                }
                            }
                            if (cursorCrossWireAlways)
                                DrawCrossWire(gdixor, pc);
                            break;
                        }
                     // CrossWire draws the cross regardless of cursorCrossWireAlways.
                     case CursorType.CrossWire:
							DrawCrossWire(gdixor, pc);
							break;
					
				}
			}
		}

		/// <summary>
		/// Two 20-pixel strokes, 10 pixels to each side of the cursor, one vertical and one
		/// horizontal.
		/// </summary>
		private void DrawCrossWire (GdiXorDrawing gdixor, Point pc) {
			Point p1c = new Point(pc.X, pc.Y - 10);
			Point p2c = new Point(pc.X, pc.Y + 10);
			gdixor.DrawLine (p1c, p2c);
			p1c.X = pc.X - 10; p1c.Y = pc.Y;
			p2c.X = pc.X + 10; p2c.Y = pc.Y;
			gdixor.DrawLine (p1c, p2c);
		}

        public CursorType TypeOfCursor {
            get => cursorType;
            set => cursorType = value;
        }

        public bool DrawCrossWireAlways {
            get => cursorCrossWireAlways;
            set => cursorCrossWireAlways = value;
        }

        /// <summary>
        /// Draw handles only CrossWire, RubberLine, RubberArrow and Rectangle; all other values
        /// fall through its switch and add nothing beyond the base drawing.
        /// </summary>
        public enum CursorType {
            None = 0,
            CrossWire = 1,
            RubberLine = 2,
            RubberArrow = 3,
            Rectangle = 4,
            Custom = 5,
            Default = 6,
            eCross = 7,
            ArrowSmall = 8,
            Arrow = 9,
            Cursor3D = 10,
            Traffic = 11,
            ccrNone = 12,
            longCross = 13,
            Object = 14,
            Wire = 15,
            Standard = 16,
            Plus = 17,
            Cross = 18,
            NotAllowedCursor = 19,
            AutomaticCursorTransformation = 20,
            CreateObject = 21,
            normal = 22,
            no = 23,
            Crosshair = 24,
            User = 25,
            Curs_Standard = 26,
            eNotPossible = 27,
            NoDraw = 28,
            Normal = 29,
            Shown = 30,
            Alpha = 31,
            eOk = 32,
            Scale = 33,
            Pencil = 34,
            Xyz = 35,
            LineCenter = 36,
        }
    }
}
