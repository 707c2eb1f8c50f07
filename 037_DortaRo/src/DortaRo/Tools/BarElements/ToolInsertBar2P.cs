using System;
using ResourceHelper = Torvolio.PlugIns.RoofConsEx.ResourceHelper;

using System.Drawing;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

using Torvolio.CyMath.Geo2D;
using Torvolio.PlugIns.RoofConsEx;


namespace DortaRo.Tools.BarElements
{
    #region insert ToolInsertBar2P 
    /// <summary>
    /// Tool that places one bar element from two clicked points; the first click sets P1, the
    /// second sets P2 and inserts the bar.
    /// </summary>
    public class ToolInsertBar2P : ToolRoofBarBase
    {
        /// <summary>
        /// Build a StylePropertiesCollList for default use.
        /// </summary>
        private Torvolio.CyCore.Collections.BasePropertiesCollList allRoofStyleProps = new Torvolio.CyCore.Collections.BasePropertiesCollList();

        public ToolInsertBar2P(Document doc, BFoil foil, string undoText,
            Cursor cursor, ExclusiveMode exclusiveMode, global::DortaRo.Elements.BarElements.BarBaseProperties barProps)
            : base(doc, foil, undoText, 
            cursor, exclusiveMode, barProps)
        {
            // The flags are cleared first and then set, so only the crosswire cursor is active
            // when the tool starts.
            this.UniversalCursor3D.CursorFlags = global::DortaRo.Common.Tools.Cursor3dUniversalFlags.none;
            this.UniversalCursor3D.CursorFlags = (global::DortaRo.Common.Tools.Cursor3dUniversalFlags.crosswire);
        }

        #region Member Functions
        /// <summary>
        /// The actions when the Cancel Contextmenu was clicked.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public override void Menu_CancelClick(object sender, EventArgs e)
        {
            // Views are refreshed before the tool is popped, so transient previews drawn by this
            // tool are redrawn away.
            UpdateAllViews(ViewUpdateReason.TransientOjectsChanged);
            //cancel tool
            document.ToolStack.Pop(Tool.Result.Escape);
        }

        protected override global::DortaRo.Elements.BarElements.BarBaseElement NewBarElement(
            Matrix34 barEleMat, global::DortaRo.Elements.BarElements.BarBaseProperties currProps)
        {
            // The bar length comes from AxisLength, which the base tool derives; this override
            // only chooses the element type.
            return new global::DortaRo.Elements.BarElements.BarBaseElement(Document, barEleMat,
                AxisLength, currProps);
        }

        protected override void OnBeforeInsertToDocument(AECElement aec)
        {
        }

        protected override void OnAfterInsertToDocument(AECElement aec)
        {
        }
            
        /// <summary>
        /// sets coordinate system/ reference plane.
        /// </summary>
        /// <param name="point">3d point where the reference plane should be passed.</param> 
        /// <returns>true, when setting reference plane was sucessfully</returns>
        protected override bool SetReferencePlane(Vector3 point)
        {
            // On any exception the method reports false instead of throwing, so callers must check
            // the result.
            try
            {
                // The plane is cleared here on purpose; SetTargetPoint rebuilds it from the cursor
                // position in top view.
                this.Referenceplane = null;
                this.ReferenceplaneMatrix = new Matrix34();
                this.ReferenceplaneMatrixInvers = new Matrix34();

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Sets the target point, using the surface under the mouse pointer or the working plane
        /// as a reference. Only for use in ViewMap2Ds!
        /// </summary>
        /// <param name="viewMap">IViewMap where the target point should be set</param>	
        protected override void SetTargetPoint(IViewMapGeo viewMap)
        {
            // Only in top view is a plane built: a horizontal plane through the cursor at the
            // working plane's height. In other views the plane stays null and the base class finds
            // the target.
            if (CurrentViewMap.ViewMan is ViewManTopView)
            {
                this.ReferenceplaneMatrix = Matrix34.Translation(currentPoint.x, 
                    currentPoint.y, foil.WorkingPlane.PlanePoint.z);

                // The inverse is kept next to the matrix so points can be mapped in and out of
                // plane space without inverting again.
                this.ReferenceplaneMatrixInvers = Matrix34.Invert(ReferenceplaneMatrix);
                referencePlane = new PlanePN(ReferenceplaneMatrix.Origin, (ReferenceplaneMatrix.MultNormalNotNormalize(Vector3.unitZ)));
            }
            else
            {
                referencePlane = null;
            }
            // Runs after the plane is set, so the base class uses the plane just computed.
            base.SetTargetPoint(viewMap);
        }

        /// <summary>
        /// Transfers a 3d point and stores it in the point list.
        /// </summary>
        /// <param name="Point">a 3d point</param>
        protected override Tool.Result TransferPoint(Vector3 point)
        {
            // The base call adds the point, so Count already includes this click when it is
            // checked below.
            base.TransferPoint(point);

            if (this.Count == 1)
            {
                // P1 is copied from targetPoint, not from the point argument, so any snapping by
                // the target logic is kept.
                this.P1 = new Vector3(targetPoint);
                
                // The cursor switches to a bar preview after the first point so the user sees the
                // bar follow the mouse.
                UniversalCursor3D.CursorFlags = global::DortaRo.Common.Tools.Cursor3dUniversalFlags.none;
                UniversalCursor3D.CursorFlags = (global::DortaRo.Common.Tools.Cursor3dUniversalFlags.barEle |
                                                global::DortaRo.Common.Tools.Cursor3dUniversalFlags.crosswire | 
                                                 global::DortaRo.Common.Tools.Cursor3dUniversalFlags.barEleWireframe);
            }
            else
            {
                if (this.Count > 1)
                {
                    this.P2 = new Vector3(targetPoint);

                    // The bar is inserted with an empty style list, so only the tool's bar
                    // properties apply.
                    InsertBar(true, allRoofStyleProps);

                    // reset all
                    this.Poly.Points.Clear();                    

                    // Clearing the points lets the next click start a new bar without restarting
                    // the tool.
                    return Tool.Result.GoOn;
                }
            }

            // Cancel is returned on every path, so the tool stays on the stack after each click.
            return Tool.Result.GoOn;
        }

        public override Tool.Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
        {
            return base.OnKeyDown(sender, e, viewMap);
        }

        /// <summary>
        /// Sets the Statusbar Text
        /// </summary>        
        public override void SetStatusbarText()
        {
            base.SetStatusbarText();

            // For Count of 2 or more no text is set here, since the points are cleared right after
            // insertion.
            if (this.Count == 0)
            {
                Application.StatusbarText = ResourceHelper.GetString("strBarEleEnterPoint1");
            }
            else if (this.Count == 1)
            {
                Application.StatusbarText = ResourceHelper.GetString("strBarEleEnterPoint2");
            }
        }
        #endregion
    }
    #endregion
}
