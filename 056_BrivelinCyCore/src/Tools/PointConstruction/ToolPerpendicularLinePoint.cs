/*
 * Builds a point held on a line that runs, within the view plane, perpendicular to a line snapped
 * in a 2D view. The class keeps its own count. The first click on a snapped line makes the
 * perpendicular through the foot of the click, and the mouse then slides that perpendicular along
 * the original line. The second click fixes the perpendicular through the mouse position and
 * pushes it onto ToolConstraintStack, and the third click returns Result.Point. SnapLine is the
 * line the cursor draws and constraintLine is the line being followed.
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
        /// Summary description
        /// </summary>
        public class ToolPerpendicularLinePoint : Tool
        {
            
    		#region Constructors

			public ToolPerpendicularLinePoint(Tool tool, Document doc,  BFoil foil, string undoText)
                : base(doc, foil, undoText, null, ExclusiveMode.Nestable)
			{
				restrictToWorkingPlane = false;
				parentTool = tool;
				cursor = new CursorPerpendicularLinePoint(this, CursorStandard.CursorType.CrossWire);
			}
    		#endregion

            #region Tool Overrides

			protected override Result TransferPoint(Vector3 point)
			{
 				base.TransferPoint(point);

				if (count == 0)
				{
					if (SnapLine != null)
					{
                        ViewMap2D viewMap = currentViewMap as ViewMap2D;
                        if (viewMap == null)    
                        {
                            viewMap = currentViewMap as ViewMap2D;
                            if (viewMap == null)
                                return Result.GoOn;
                        }

                        // The view manager supplies the view-plane normal; without a 2D view
                        // manager the click is ignored.
                        ViewMan2D viewMan = viewMap.ViewMan as ViewMan2D;
                        if (viewMan == null)
                            return Result.GoOn;

                        constraintLine = SnapLine;
                        Vector3 point1 = constraintLine.PerpendicularPoint(point);
                        // Crossing the view normal with the line direction gives a direction in
                        // the view plane at right angles to the line. Example: normal (0, 0, 1)
                        // and direction (1, 0, 0) give (0, 1, 0). A click at (3, 2, 0) has the
                        // foot (3, 0, 0), so the perpendicular runs from (3, 0, 0) to (3, 1, 0).
                        Vector3 point2 = Vector3.CrossProduct(viewMan.ViewPlane.Normal, constraintLine.GetDirection(true)) + point1;
                        // SnapLine now shows the perpendicular, while constraintLine keeps the
                        // original line for the sliding in ModifyCursorOnReplace.
                        SnapLine = new Line3(point1, point2);

                        UpdateAllViews(ViewUpdateReason.DrawCursor);

						count++;
					}
				}
				else if (count == 1)
				{
					if (SnapLine != null )
					{
                        // Only a 2D current view continues to the constraint step.
                        if (!(currentViewMap is ViewMap2D) && !(currentViewMap is ViewMap2D))
                            return Result.GoOn;

                        // constraint point on the constraint line
                        Vector3 ppoint = SnapLine.PerpendicularPoint(currentPoint);

                        // Shifts the perpendicular sideways onto currentPoint, so the pushed
                        // constraint passes through the mouse position.
                        SnapLine.Translate(currentPoint - ppoint);
					
                        constraintLine = SnapLine;

                        // The cursor line is dropped once it has become a constraint; from count 2
                        // on, ModifyCursorOnReplace has no branch to update it.
                        SnapLine = null;

                        ToolConstraintStack.Push(new ToolConstraintLine(constraintLine, true));

					    count++;
    				}
				}
				else if (count == 2)
				{
					// The third click returns Point and leaves count at 2.
					return Result.Point;
				}

				return Result.GoOn;
			}

            public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
            {
                // Only the view where the tool started is handled.
                if (viewMap != startViewMap) return;

                ViewMap2D viewMap2D = viewMap as ViewMap2D;

                if (viewMap2D == null) return;

                if (count == 0)
                {
                    if (snapInfo != null)
                    {
                        if (snapInfo.Count > 0)
                        {
                            if (snapInfo[0].Type == SnapData.SnapType.Line)
                            {
                                Line2 snapLine = snapInfo[0].SnapLine;

                                // Both ends of the 2D snap line are passed through viewMap2D.F to
                                // form the Line3 that TransferPoint works with.
                                SnapLine = new Line3(viewMap2D.F(snapLine.p1), viewMap2D.F(snapLine.p2));

                                return;
                            }
                        }
                    }

                    if (SnapLine != null)
                    {
                        SnapLine = null;
                        return;
                    }
                }
                else if (count == 1)
                {
                    // Shifts the perpendicular by how far the foot on the original line moved
                    // between the last and the current mouse position, so it slides along that
                    // line. Example: on a line along x, moving from (3, 2, 0) to (5, 1, 0) moves
                    // the foot from (3, 0, 0) to (5, 0, 0), a shift of (2, 0, 0).
                    if (SnapLine != null && constraintLine!=null)
                    {
                        Vector3 lastpPoint = constraintLine.PerpendicularPoint(lastCurrentPoint);
                        Vector3 translate = constraintLine.PerpendicularPoint(currentPoint) - lastpPoint;
                        
                        SnapLine.Translate(translate);
                    }
                }
            }

            public override void SetStatusbarText()
			{
                if (count == 0)
                    Application.StatusbarText = ResourceHelper.GetString("ToolPerpendicularLinePoint.1");
                else if (count == 1)
                    Application.StatusbarText = ResourceHelper.GetString("ToolPerpendicularLinePoint.2");
                else if (count == 2)
                    Application.StatusbarText = ResourceHelper.GetString("ToolLinePoint.3");

			}

            #endregion

            #region Properties
            
            /// <summary>
            /// Exposes this class's own count, which TransferPoint and ModifyCursorOnReplace use as
            /// the step number.
            /// </summary>
            public virtual int Count { get { return count; }}

			/// <summary>
			/// Get/Set a logical line as a snap object , it determines perpendicular foot
			/// </summary>
            public Line3 SnapLine
            {
                get { return snapLine; }
                set { snapLine = value; }
            }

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

            /// <summary>
            /// The value is 0 before a line is picked, 1 while the perpendicular slides and 2 once
            /// its constraint is pushed.
            /// </summary>
            private int count = 0;
			private Line3 snapLine; // snap Line in WorldCoordinates
			private Line3 constraintLine; // constraint line in WorldCoordinates

            #endregion
        }
}
