#region Using directives


using Brivelin.CyCore;
using Brivelin.CyCore.Cursors;
using Brivelin.CyMath;
using Brivelin.CyAEC;
using Brivelin.CyAEC.Commands;
using Brivelin.CyVisu;

#endregion // Using directives

namespace Brivelin.AECPlus.Tools
{
    #region Class ToolRectOnPlane

    /// <summary>
    /// Tool for drawing a rectangle on a reference plane.
    /// </summary>
    public class ToolRectOnPlane : ToolMulti3D
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance of the <see cref="ToolRectOnPlane"/> class.
        /// </summary>
        /// <param name="doc"></param>
        /// <param name="foil"></param>
        /// <param name="undoText"></param>
        /// <param name="cursor"></param>
        public ToolRectOnPlane(Document doc, BFoil foil, string undoText, Cursor cursor)
            : base(doc, foil, undoText, cursor, ExclusiveMode.Cursorposition, PolyType.Rectangle)
        {
            // Starts with no plane, so the first click is taken as the plane pick.
            this.restrictToWorkingPlane = false;
            this.referencePlane = null;
        }

        #endregion // Constructors


        #region Methods

        /// <summary>
        /// Transfers the target point to the tool.
        /// The first point defines the reference plane.
        /// </summary>
        /// <param name="point">The target point.</param>
        /// <returns></returns>
        protected override Result TransferPoint(Vector3 point)
        {
            Result result = base.TransferPoint(point);
            // The first click only picks the plane, so no corner is stored until a reference plane
            // exists; later clicks are read as corners.
            if (Referenceplane == null)
            {
                // Define working plane
                bool foundPlane = SetReferencePlane(point);
                // Clearing the flags first drops any earlier cursor mode, so only the crosshair
                // shows while the first corner is awaited.
                MultiCursor3D.cursorFlags = 0;
                MultiCursor3D.cursorFlags |= CursorMulti3DFlags.crosswire;

            }
            else
            {
                // Update visibility of cursor
                if (Count == 1)
                {
                    // Update point
                    P1 = new Vector3(targetPoint);
                    // From the first corner on, the cursor adds the rubber-band rectangle to the
                    // crosshair; the flags are cleared first so no earlier mode stays set.
                    MultiCursor3D.cursorFlags = 0;
                    MultiCursor3D.cursorFlags |= CursorMulti3DFlags.crosswire;
                    MultiCursor3D.cursorFlags |= CursorMulti3DFlags.rect;
                }
                else if (Count > 1)
                {
                    // Update points
                    P2 = new Vector3(targetPoint);
                    // Next
                    return Result.Done;
                }
            }
            // Next point
            return Result.Ok;
        }

        /// <summary>
        /// Sets the text in the status bar.
        /// </summary>
        public override void SetStatusbarText()
        {
            // The base text is set first so it can be replaced below while no plane is picked.
            base.SetStatusbarText();
            if (referencePlane == null)
            {
                // Until a plane exists the status bar asks the user to pick one instead of showing
                // the base prompt.
                Application.StatusbarText = ResourceHelper.GetString(Messages.Localization.L(1201));
            }
        } // void SetStatusbarText( )


        #endregion // Methods
    }

    #endregion // Class ToolRectOnPlane
}
