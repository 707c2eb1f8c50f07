/*
 * Lets the user pick a plane and then draw a rectangle on it, reusing a multi-point 3D tool in
 * rectangle mode. TransferPoint runs for each entered point. The first point sets the reference
 * plane, the next fixes P1, and the one after that fixes P2 and ends the tool. Meanwhile the
 * cursor changes from a crosswire to a crosswire with a rectangle.
 */
using System;
using System.Text;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;

using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix.Tools
{
    /// <summary>
    /// Create rectangle on a picked plane.
    /// </summary>
    public class ToolRectOnPlane : ToolMulti3D
    {
        #region Constructors
        public ToolRectOnPlane(
            Document doc,
            BFoil foil,
            String undoText,
            Cursor cursor)
            : base(
            doc,
            foil,
            undoText,
            cursor, 
            Tool.ExclusiveMode.None,
            ToolPolygon.PolyType.Rect)
        {
            // The reference plane starts empty, so the first point always picks the plane and the
            // status bar prompts for it.
            restrictToWorkingPlane = false;
            referencePlanePN = null;
        }
        #endregion Constructors

        #region Public methods

        #endregion end Public methods

        #region Protected methods

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            base.TransferPoint(point);
            if (this.Referenceplane == null)
            {
                this.SetReferencePlane(point);
                this.MultiCursor3D.cursorFlags = 0;
                this.MultiCursor3D.cursorFlags = CursorMulti3DFlags.crosswire;
            }
            else 
            {
                // Count is read after the base has processed the point: 1 selects the first
                // corner, and anything larger the second corner.
                if (this.Count == 1)
                {
                    
                    this.P1 = new Vector3(this.targetPoint);
                    this.MultiCursor3D.cursorFlags = 0;
                    this.MultiCursor3D.cursorFlags = CursorMulti3DFlags.crosswire | CursorMulti3DFlags.rect;
                }
                else if  (this.Count > 1)
                {
                    // The second corner completes the rectangle, so DONE ends the tool here.
                    this.P2 = new Vector3(this.targetPoint);
                    return Tool.Result.DONE;
                }
               
            }
            return Tool.Result.CONTINUE;


        }

       #endregion end Protected methods
      
        #region Public properties

        public override void SetStatusbarText()
        {
            base.SetStatusbarText();

            // The plane prompt replaces the base status text only while no plane has been picked.
            if (this.referencePlanePN == null)
            {
                Application.StatusbarText = ResourceHelper.GetString("strEnterPlane");
            }
        }
        #endregion end Public properties

    }

}
