/*
 * Builds a point where two lines snapped in a 2D view cross. The first click on a snapped line
 * stores it as the cursor's FirstIntersectionLine and sets count to 1. As the mouse then moves,
 * ModifyCursorOnReplace tests each snapped line against that first line and keeps the crossing in
 * the cursor's IntersectionPoint. The second click returns Result.Point with that crossing, or
 * keeps waiting while there is none.
 */
using System.Windows.Forms;

using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Cursors.PointConstruction;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Tools.PointConstruction
{
        /// <summary>
        /// Summary description for ToolIntersectionPoint.
        /// </summary>
        public class ToolIntersectionPoint : ToolTwoPoints
        {
    		#region Constructors

			public ToolIntersectionPoint(Tool tool, Document doc,  BFoil foil, string undoText)
                : base(doc,foil, undoText, null, ExclusiveMode.Nestable)
			{
				restrictToWorkingPlane = false;
				parentTool = tool;
				cursor = new CursorIntersectionPoint(this, CursorStandard.CursorType.CrossWire);
			}

    		#endregion

            #region Tool Overrides

			protected override Result TransferPoint(Vector3 point)
			{
				UpdateAllViews(ViewUpdateReason.ClearCursor);
				currentPoint = point;

                // The picked lines and the crossing are stored on the cursor, so any other cursor
                // type ends the tool with Done.
                if (!(this.cursor is CursorIntersectionPoint)) return Result.Done;

                CursorIntersectionPoint cursor = (CursorIntersectionPoint)this.cursor;

                if (count == 0)
                {
                    // A click without a snapped line returns GoOn and leaves count at 0.
                    if (cursor.CurrentSnapLine != null)
                    {
                        cursor.FirstIntersectionLine = cursor.CurrentSnapLine;
                        count++;
                    }

                    return Result.GoOn;
                }
                else if (count == 1)
                {
                    // If no line is hovered, or the hovered line does not cross the first one,
                    // IntersectionPoint is null and the tool waits for another click.
                    if (cursor.IntersectionPoint != null)
                    {
                        // The computed crossing replaces the clicked position.
                        currentPoint = cursor.IntersectionPoint;

                        return Result.Point;
                    }
                }
                return Result.GoOn;;
			}
    		#endregion


            public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
            {
                // This compares against currentViewMap, not startViewMap, so any view under the
                // mouse is handled as long as it is 2D.
                if (viewMap != currentViewMap ) return;

                ViewMap2D viewMap2D = viewMap as ViewMap2D;

                if (viewMap2D == null) return;

                CursorIntersectionPoint cursor = this.cursor as CursorIntersectionPoint;

                if (snapInfo != null)
                {
                    if (snapInfo.Count > 0)
                    {
                        if (snapInfo[0].Type == SnapData.SnapType.Line)
                        {
                            if (count == 0)
                            {
                                 cursor.CurrentSnapLine = snapInfo[0].SnapLine;
                            }
                            else if (cursor.FirstIntersectionLine != null)
                            {
                                // intPoint is passed to IntersectLine and then used as the
                                // crossing. It is read only when the result is not NoIntersection.
                                Vector2 intPoint = new Vector2();
					                          
                                if ( snapInfo[0].SnapLine.IntersectLine(cursor.FirstIntersectionLine, 1.0000000000000002e-10, intPoint) != Line2.IntersectLineResult.NoIntersection)
						        {
							        cursor.CurrentSnapLine = snapInfo[0].SnapLine;
                                    cursor.IntersectionPoint = viewMap2D.F(intPoint);
						        }
						        else
						        {
							        // Lines that do not cross clear both the line and the point,
							        // so a stale crossing cannot be taken by the next click.
							        cursor.CurrentSnapLine = null;
                                    cursor.IntersectionPoint = null;	                                
						        }
                            }

                            return;
                        }
                    }
                }

                // Leaving a line snap clears the hovered line and the crossing but keeps
                // FirstIntersectionLine.
                if (cursor.CurrentSnapLine != null)
                {
                    cursor.CurrentSnapLine = null;
                    cursor.IntersectionPoint = null;
                    return;
                }
            }

            /// <summary>
            /// Count 0 asks for the first line; any higher count asks for the second.
            /// </summary>
            public override void SetStatusbarText()
			{
                if (count == 0)
                    Application.StatusbarText = ResourceHelper.GetString("ToolIntersectionPoint.1");
                else if (count >= 1)
                    Application.StatusbarText = ResourceHelper.GetString("ToolIntersectionPoint.2");
			}

            #region Properties

		    public Tool ParentTool { get { return parentTool; }
		    }
            #endregion

            #region private Members

		    private Tool parentTool;

            #endregion
        }
}
