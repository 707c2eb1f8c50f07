/*
 * Lets a point be typed in a dialog instead of picked. On activation the tool shows
 * EditPointDialog over the current view, with either the absolute coordinates or the offset from a
 * reference point. It then pops itself off the document's ToolStack with Result.Point on OK, or
 * with Result.Done otherwise. TransferPoint always answers Point.
 */
using System.Windows.Forms;

using Torvolio.CyCore.Cursors;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Cursor = Torvolio.CyCore.Cursors.Cursor;


namespace Torvolio.CyCore.Tools.PointConstruction
{
        /// <summary>
        /// Summary description for ToolPointCoordinates.
        /// </summary>
        public class ToolPointCoordinates : Tool
        {
    		#region Constructors

	        public ToolPointCoordinates(Tool tool, Document doc,  BFoil foil, string undoText, Cursor cursor,
		        ExclusiveMode exclusiveMode, Vector3 point)
                : base (doc, foil, undoText, cursor, exclusiveMode)
	        {
		        currentPoint = point;
		        parentTool = tool;
                isRelativ = false;
	        }

    		/// <summary>
    		/// This constructor makes the tool relative: point2 is the reference, and the dialog
    		/// shows its difference from point.
    		/// </summary>
    		public ToolPointCoordinates(Tool tool, Document doc, BFoil foil, string undoText, Cursor cursor,
		        ExclusiveMode exclusiveMode, Vector3 point, Vector3 point2)
                : base(doc,foil, undoText, cursor, exclusiveMode)
	        {
		        currentPoint = point;
		        parentTool = tool;
		        tempPoint = point2.Clone() as Vector3;

		        isRelativ = true;
	        }
    		#endregion

            #region Tool Overrides

	        /// <summary>
	        /// The dialog opens as soon as the tool becomes active, after the base activation has
	        /// run.
	        /// </summary>
	        public override void OnActivate()
	        {
		        base.OnActivate ();

		        DesignCoordinates();
	        }
            #endregion


            #region protected Members

	        protected override Result TransferPoint(Vector3 point)
	        {
		        return Result.Point;
	        }
            #endregion

            #region Properties

            public bool Relativ { get { return isRelativ; } }

            #endregion

            #region private Members

		    private void DesignCoordinates()
	        {
		        Form parent = CurrentViewMap.View as Form;
		        Vector3 coords = new Vector3(currentPoint);

		        // Example: point (1, 1, 0) and reference (4, 5, 0) show (3, 4, 0); if accepted as
		        // shown, currentPoint + coords gives (4, 5, 0).
		        if (isRelativ)
			        coords = tempPoint - coords;

		        EditPointDialog dlg = new EditPointDialog(coords);

		        if (isRelativ)
			        dlg.Title = ResourceHelper.GetString("ToolPointCoordinates.Relativ");
		        else
			        dlg.Title =ResourceHelper.GetString("ToolPointCoordinates.Absolute");
		        
		        // The dialog is modal and is owned by the current view when that view is a Form.
		        if (dlg.ShowDialog(parent) == DialogResult.OK)
		        {
		            if (isRelativ == false)
			            currentPoint = coords; // Absolute
		            else
		            {
			            // Relativ
			            currentPoint = currentPoint + coords;
		            }

			        // Pop this tool off
			        ToolStack stack = document.ToolStack;
			        if (stack != null)
			        {
				        // Popping with Point here, and with Done on cancel, tells the stack
				        // whether a point was produced.
				        Tool t = stack.Pop(Result.Point);
			        }
		        }
                else
                {
                    // Pop this tool off
                    ToolStack stack = document.ToolStack;
                    if (stack != null)
                    {
                        Tool t = stack.Pop(Result.Done);
                    }
                }
	        }

		    Tool parentTool;
            bool isRelativ;
            Vector3 tempPoint;
            #endregion
        }
}
