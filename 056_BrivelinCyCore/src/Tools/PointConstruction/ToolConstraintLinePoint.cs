/*
 * Builds a point that is held on a line taken from a snapped line in a 2D view. In offset mode the
 * line is first shifted, parallel to itself, to pass through a picked position.
 * ModifyCursorOnReplace keeps the cursor's CurrentSnapLine in step with the mouse, and
 * TransferPoint advances count on each click. TransferPoint pushes the chosen line onto
 * ToolConstraintStack and, once count is 2, constrains the clicked point and returns Result.Point.
 * Without lineOffset, one click both picks and pushes the line, taking count from 0 to 2; with
 * lineOffset, pushing takes a second click.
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
        /// Summary description for ToolConstraintLinePoint.
        /// </summary>
        public class ToolConstraintLinePoint : ToolTwoPoints
        {
    		#region Constructors

	        /// <summary>
	        /// lineOffset selects the two-click path, where the snapped line follows the mouse
	        /// before it becomes the constraint.
	        /// </summary>
	        public ToolConstraintLinePoint(Tool tool, Document doc, BFoil foil, string undoText, bool lineOffset)
                : base(doc,foil, undoText, null, ExclusiveMode.Nestable)
	        {
		        restrictToWorkingPlane = false;

		        parentTool = tool;
                _lineOffset = lineOffset;
                cursor = new CursorConstraintLinePoint(this, CursorStandard.CursorType.CrossWire);

            }

    		#endregion

            #region Tool Overrides

            protected override Result TransferPoint(Vector3 point)
	        {
		        UpdateAllViews(ViewUpdateReason.ClearCursor);
		        currentPoint = point;				// no snapping!!

                // Any other cursor type ends the tool with Result.Done, since every step reads
                // CurrentSnapLine from this cursor type.
                if (!(this.cursor is CursorConstraintLinePoint)) return Result.Done;

                CursorConstraintLinePoint cursor = (CursorConstraintLinePoint)this.cursor;


                // A click with no snapped line, no current view or a non-2D view leaves count
                // unchanged and returns GoOn.
                if (count == 0)
                {
                    if (cursor.CurrentSnapLine != null && currentViewMap != null)
                    {
                        // Constraint Line in views coordinate
                        if (currentViewMap is ViewMap2D)
                        {
                            ViewMap2D viewMap = (ViewMap2D)currentViewMap;

                            // This first increment marks the line as picked. In offset mode count
                            // stays at 1, which lets ModifyCursorOnReplace start shifting the
                            // line.
                            count++;

                            if (_lineOffset == false)
                            {
                                Vector3 p1 = viewMap.F(cursor.CurrentSnapLine.p1);
                                Vector3 p2 = viewMap.F(cursor.CurrentSnapLine.p2);
                                constraintLine = new Line3(p1, p2);

                                this.ToolConstraintStack.Push(new ToolConstraintLine(constraintLine, true));

                                cursor.CurrentSnapLine = null;

                                // This is the second increment in the same click, so the next
                                // click is already the final point pick.
                                count++;
                            }
                        }
                    }
                }
                else if (count == 1)
                {
                    // This branch is reached only in offset mode. The line pushed here is the one
                    // ModifyCursorOnReplace has moved through the mouse position.
                    if (currentViewMap != null)
                    {
                        // Constraint Line in views coordinate
                        if (currentViewMap is ViewMap2D)
                        {
                            ViewMap2D viewMap = (ViewMap2D)currentViewMap;

                            Vector3 p1 = viewMap.F(cursor.CurrentSnapLine.p1);
                            Vector3 p2 = viewMap.F(cursor.CurrentSnapLine.p2);
                            constraintLine = new Line3(p1, p2);

                            // The constraint is pushed before the snap line is cleared. Clearing
                            // the line stops the cursor from drawing it after this click.
                            this.ToolConstraintStack.Push(new ToolConstraintLine(constraintLine, true));

                            cursor.CurrentSnapLine = null;

                            count++;
                        }
                    }
                }
                else if (count == 2)
                {
                    if (ToolConstraintStack != null)
                    {
                        // ConstrainPoint may change currentPoint through the ref argument. Its
                        // bool result is not read, so Point is returned either way.
                        bool result = ToolConstraintStack.ConstrainPoint(this, ref currentPoint);
                    }

                    return Result.Point;
                }


                return Result.GoOn;
	        }
    		#endregion

            /// <summary>
            /// Only the view where the tool started and only 2D views are handled, and nothing
            /// happens once count is above 1.
            /// </summary>
            public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
            {
                // if count > 1, means the first point is alredy defined

                if (count > 1) return;

                if (viewMap != startViewMap) return;

                ViewMap2D viewMap2D = viewMap as ViewMap2D;

                if (viewMap2D == null) return;


                if (count == 0)
                {
                    CursorConstraintLinePoint cursor = this.cursor as CursorConstraintLinePoint;

                    if (snapInfo != null)
                    {
                        if (snapInfo.Count > 0)
                        {
                            // Only the first snap entry counts. If it is a line, the cursor shows
                            // it; otherwise any line shown before is cleared.
                            if (snapInfo[0].Type == SnapData.SnapType.Line)
                            {
                                cursor.CurrentSnapLine = snapInfo[0].SnapLine;
                                return;
                            }
                        }
                    }

                    if (cursor.CurrentSnapLine != null)
                    {
                        cursor.CurrentSnapLine = null;
                        return;
                    }
                }
                else // count == 1 because count > 1 returned before
                {
                    CursorConstraintLinePoint cursor = this.cursor as CursorConstraintLinePoint;

                    if (cursor != null)
                    {
                        if (cursor.CurrentSnapLine != null)
                        {
                            // Translating by cP minus its foot on the line moves the line parallel
                            // to itself through cP. Example: a line on y = 0 and cP at (3, 2) give
                            // the foot (3, 0) and a shift of (0, 2), so the line lies on y = 2.
                            Vector2 cP = viewMap2D.L(currentPoint);
                            Vector2 ppoint = cursor.CurrentSnapLine.PerpendicularPoint(cP);

                            Vector2 translate = cP - ppoint;

                            cursor.CurrentSnapLine.Translate(translate);
                        }
                    }
                }
            }
 

            /// <summary>
            /// Each count value 0, 1 and 2 has its own resource string; any other value leaves the
            /// status bar text as it was.
            /// </summary>
            public override void SetStatusbarText()
            {
                if (count == 0)
                    Application.StatusbarText = ResourceHelper.GetString("ToolConstraintLinePoint.1");
                else if (count == 1)
                    Application.StatusbarText = ResourceHelper.GetString("ToolLinePoint.2");
                else if (count == 2)
                    Application.StatusbarText = ResourceHelper.GetString("ToolLinePoint.3");
            }

            #region Properties

		    public Tool ParentTool { get { return parentTool; }
		    }


            public Line3 ConstraintLine
            {
                get { return constraintLine; }
                set { constraintLine = value; }
            }
            #endregion

            #region private Members

		    private Tool parentTool;
			private Line3 constraintLine; // constraint line in WorldCoordinates
            private bool _lineOffset;

            #endregion
        }
}
