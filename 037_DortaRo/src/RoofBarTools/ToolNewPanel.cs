/*
 * Runs an interactive tool that places one bar element from two clicked points on a reference
 * plane. The first click in TransferPoint sets the reference plane when there is none, and the
 * `step` counter then decides whether the click becomes P1 or P2. When P2 is set, InsertBar adds
 * the bar and Reset clears the points, the step, the plane and the cursor, so every bar starts
 * with a fresh plane pick. SetStatusbarText reads the same plane and `step` state to choose its
 * prompt. OnDataReceived restarts plane picking after a roof surface selection.
 */
using System.Diagnostics;
using System.Drawing;

using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.IO;

using DortaRo;
using DortaRo.Tools.BarElements;
using DortaRo.Elements.BarElements;
using Torvolio.CyRoof;

namespace RoofBarTools
{    
    /// <summary>
    /// Inserts a bar element between two points on a reference plane.
    /// </summary>    
    internal class ToolInsertBarOnPlane: ToolRoofBarBase
    {
        #region Member variables
        /// <summary>
        /// to track which point was placed
        /// </summary>
        private int step = 0;
        /// <summary>
        /// Build a StylePropertiesCollList for default use.
        /// </summary>
        private Torvolio.CyCore.Collections.BasePropertiesCollList allRoofStyleProps = new Torvolio.CyCore.Collections.BasePropertiesCollList();
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor for ToolInsertBarOnPlane
        /// </summary>
        public ToolInsertBarOnPlane(Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode, DortaRo.Elements.BarElements.BarBaseProperties barProps)
            : base(doc, foil, undoText, 
            cursor, exclusiveMode, barProps)
        {
            // The tool starts in the same state it returns to after each inserted bar.
            this.Reset();
        }
        #endregion

        #region Member methods
        
        /// <summary>
        /// resets the object to initial state
        /// </summary>
        private Tool.Result Reset()
        {
            // P3 and RefEdge are cleared as well, although this tool only sets P1 and P2.
            this.P1 = null;
            this.P2 = null;
            this.P3 = null;
            this.TargetPoint = null;
            this.step = 0;

            // Clearing the polygon removes the points that base.TransferPoint collected for the
            // previous bar.
            this.Poly.Points.Clear();
            
            this.UniversalCursor3D.CursorFlags = global::DortaRo.Common.Tools.Cursor3dUniversalFlags.none;            
            // With no reference plane, the cursor goes back to picking a surface under the
            // pointer.
            this.UniversalCursor3D.CursorFlags = DortaRo.Common.Tools.Cursor3dUniversalFlags.surfaceUnderCursor;
            this.Referenceplane = null;
            this.RefEdge = null;
            // Returns GoOn so that TransferPoint can hand Reset's result straight back and keep
            // the tool active.
            return Tool.Result.GoOn;
        }

        /// <summary>
        /// Adds no key handling of its own; all keys go to the base tool.
        /// </summary>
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
            
            // no surface or working plane was clicked yet
            if (this.referencePlane == null) 
            {
                // first point
                if (CurrentViewMap is ViewMap2D)
                {
                    Application.StatusbarText = Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetString("strBarEleEnterPoint1");
                }
                else
                {
                    Application.StatusbarText = Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetString("strEnterPlane");
                }
            }
            else
            {
                // first point on the reference plane
                if (this.step == 0) {
                    // A step above 1 sets no prompt here and leaves the text from
                    // base.SetStatusbarText.
                    Application.StatusbarText = Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetString("strBarEleEnterPoint1");
                }

                // second point on the reference plane
                if (this.step == 1)
                {
                    Application.StatusbarText = Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetString("strBarEleEnterPoint2");
                }
            }
        }
        
        /// <summary>
        /// Called with the result of another tool; `resultingObject` identifies which tool it was.
        /// </summary>
        public override void OnDataReceived(Tool.Result result)
        {
            base.OnDataReceived(result);

            // a roof surface selection restarts the plane picking
            if (this.resultingObject is global::DortaRo.Common.Tools.Roof.ToolSelectRoofSurfaces) 
            {
                // Only the step, the plane and the cursor are reset here; P1 and P2 keep their
                // values until the next click overwrites them.
                this.step = 0;
                this.Referenceplane = null;
                
                this.UniversalCursor3D.CursorFlags = global::DortaRo.Common.Tools.Cursor3dUniversalFlags.none;
                this.UniversalCursor3D.CursorFlags = DortaRo.Common.Tools.Cursor3dUniversalFlags.surfaceUnderCursor;
            }
        }

        /// <summary>
        /// Transfers a 3d point and stores it in the point list.
        /// </summary>
        /// <param name="Point">a 3d point</param>
        protected override Tool.Result TransferPoint(Vector3 point)
        {
            try
            {
                // The step is counted before any other work, so the first click of a bar sees step
                // 1.
                this.step += 1;
                base.TransferPoint(point);

                if(this.Referenceplane == null)                
                {
                    // The clicked point fixes the plane, and the cursor switches from surface
                    // picking to a crosswire.
                    this.SetReferencePlane(point);
                    this.UniversalCursor3D.CursorFlags = global::DortaRo.Common.Tools.Cursor3dUniversalFlags.none;                    
                    this.UniversalCursor3D.CursorFlags = global::DortaRo.Common.Tools.Cursor3dUniversalFlags.crosswire;
                    // `step` is passed by reference, so this call can change it before the checks
                    // below run.
                    this.GetPlaneNextStep(ref step);                    
                }

                // Example: after a Reset, the first click gives step 1 and, if GetPlaneNextStep
                // leaves it there, sets P1. The second click gives step 2, sets P2, inserts the
                // bar and resets.
                if (this.step == 1)
                {
                    // The target point is computed again against the current plane before it is
                    // copied into P1.
                    this.SetTargetPoint(CurrentViewMap as ViewMapGeo);
                    this.P1 = new Vector3(targetPoint);
                    Trace.WriteLine("P1 :" + P1);
                    
                    UniversalCursor3D.CursorFlags = global::DortaRo.Common.Tools.Cursor3dUniversalFlags.none;;
                    // After the first point, the cursor shows the bar preview and its wireframe
                    // along with the crosswire.
                    UniversalCursor3D.CursorFlags = (DortaRo.Common.Tools.Cursor3dUniversalFlags.barEle | 
                                                    global::DortaRo.Common.Tools.Cursor3dUniversalFlags.crosswire | 
                                                    DortaRo.Common.Tools.Cursor3dUniversalFlags.barEleWireframe);
                }
                else if (this.step > 1)
                {
                    this.SetTargetPoint(CurrentViewMap as ViewMapGeo);
                    this.P2 = new Vector3(targetPoint);

                    // Passes `true` and the tool's own empty style list to the base InsertBar.
                    this.InsertBar(true, allRoofStyleProps);

                    // reset all
                    return this.Reset();
                }
                return Tool.Result.GoOn;
            }
            catch
            {
                // Any exception while handling a click ends the tool with Escape instead of
                // propagating.
                return Tool.Result.Escape;
            }
        }

        /// <summary>
        /// Builds a plain BarBaseElement from the given placement matrix and properties, using the
        /// tool's current AxisLength.
        /// </summary>
        protected override global::DortaRo.Elements.BarElements.BarBaseElement NewBarElement(Matrix34 barEleMat, global::DortaRo.Elements.BarElements.BarBaseProperties currProps)
        {
            return new BarBaseElement(this.Document, barEleMat, this.AxisLength, currProps);
        }

        #endregion        
        #region implemtation on ToolExec
        /// <param name="aec">Element</param>
        protected override void OnBeforeInsertToDocument(AECElement aec)
        {
            
        }

        /// <param name="aec">Element</param>
        protected override void OnAfterInsertToDocument(AECElement aec)
        {
        }
        #endregion
    }

    /// <summary>
    /// Holds no state; its constructor does nothing.
    /// </summary>
    class EmptyBarStub
    {
        public EmptyBarStub()
        {
        }
    }
}
