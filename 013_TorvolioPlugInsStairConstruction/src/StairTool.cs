/*
 * Interactive plan tool that collects polygon points and turns them into a stair element with a
 * text label. The constructor loads or creates one shared set of stair defaults, and each new
 * stair receives a clone carrying the picked polygon and the current side mode. A stair is created
 * when the tool finishes with at least two points, when a key yields a finish result, or on
 * mouse-up in two-point mode. Creation first derives a step layout from the walking line, then
 * shows the stair dialog, and on OK inserts stair and label. The picked points are cleared after
 * every creation or abort.
 */
namespace Torvolio.PlugIns.StairConstruction
{
    using System;
    using System.Text;
    using System.Windows.Forms;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Windows.Forms;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.Text;
    using Torvolio.CyCore.Tools;
    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Elements.Stair;
    using Torvolio.CaltaRa.Elements.Stair.StairMath;
    using Torvolio.CaltaRa.Model;
    using Application = Torvolio.CyCore.Application;
    using Cursor = Torvolio.CyCore.Cursors.Cursor;

    [Serializable()]
    public class StairTool : ToolPolygon
    {
        /// <summary>
        /// Shared defaults for every stair this tool creates; the Properties list exposes this same
        /// instance, so edits made there carry over to later stairs.
        /// </summary>
        private readonly BaseStairProperties properties;
        /// <summary>
        /// With TwoPoints, OnMouseUp creates the stair as soon as two points exist; with TapeWorm,
        /// creation waits for a finish or a key.
        /// </summary>
        private readonly CursorType cursorType;
        /// <summary>
        /// Starts at the enum's default value, is cycled by ToggleInputMode and is copied into each
        /// stair's InputMode.
        /// </summary>
        private eStairSide side;

        /// <param name="doc">Document</param>
        /// <param name="foil">Foil</param>
        /// <param name="undoText">Undo Text</param>
        /// <param name="cursor">Cursor to draw current point</param>
        /// <param name="exclusiveMode">No changes of mouse or statusbar pane</param>
        /// <param name="cursorType">Input Mode (Two points/tape worm)</param>
        public StairTool(Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode, CursorType cursorType) :
            base(doc, foil, undoText, cursor, exclusiveMode, PolyType.POLY)
        {
            Application.ShowHtmlHelp("InsertStair", true);
            // A missing entry, or one of another type (the as cast then yields null), falls back
            // to fresh defaults below.
            this.properties = (Application.BaseProps.FindBaseProperties(typeof(BaseStair), 0)
                as BaseStairProperties);
            if (this.properties == null)
            {
                this.properties = new BaseStairProperties(typeof(BaseStair), 0);
            }
            this.properties.Materials.InstantiateVisuMaterials(true);
            this.properties.LevelChangeable = true;
            this.cursorType = cursorType;
            // The stair cursor is built only when the caller supplies none; ModifyCursorOnReplace
            // draws its preview only for a CursorStair.
            if (cursor == null)
            {
                this.InitCursor();
            }
        }

        public override BasePropertiesCollList Properties
        {
            get 
            {
                // A new list is built on each read, but it wraps the same properties object rather
                // than a copy.
                BasePropertiesCollList result = new BasePropertiesCollList();
                result.Add(this.properties);
                return result; 
            }
        }

        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);
            // active graphics
            CursorStair cursorStair = this.cursor as CursorStair;
            if (cursorStair == null)
            {
                return;
            }
            // only draw if this is the current view man
            if (viewMap != this.currentViewMap)
            {
                return;
            }
            // The old 3D preview is removed and views refreshed before the cursor moves to the
            // current point; views are then refreshed again and the new preview is drawn with no
            // offset.
            cursorStair.Clear3D(viewMap);
            // Update all views
            this.UpdateAllViews(ViewUpdateReason.REGULAR);
            cursorStair.UpdateCursor(this.currentPoint);
            // Update all views
            this.UpdateAllViews(ViewUpdateReason.ALL);
            cursorStair.Draw3D(viewMap, Vector3.zeroVector);
        }

        public override void SetStatusbarText()
        {
            // With no point picked yet there is no segment to measure, so the base text is shown.
            if (this.Poly.PointCount == 0)
            {
                base.SetStatusbarText();
                return;
            }
            // Length and angle use only x and y, but the status text still shows z of the last
            // point; for a last point (0,0) and a cursor at (3,4) the length reads 5.
            Vector2 v2Current = new Vector2(this.CurrentPoint.x, this.CurrentPoint.y);
            Vector2 v2Last = new Vector2(this.Poly.Points[this.Poly.PointCount - 1].x, this.Poly.Points[this.Poly.PointCount - 1].y);
            double dLength = v2Last.Subtracted(v2Current).Length;
            // The angle is taken from the last point towards the cursor, while the length is the
            // same in either direction.
            double dAngle = v2Current.Subtracted(v2Last).Angle;
            Application.StatusbarText = string.Format(
                "{0}  x: {1}, y: {2}, z: {3}; {4}: {5}; {6}: {7}",
                ResourceHelper.GetString("CursorStart"),
                Util.Round(this.Poly.Points[this.Poly.PointCount - 1].x, 2),
                Util.Round(this.Poly.Points[this.Poly.PointCount - 1].y, 2),
                Util.Round(this.Poly.Points[this.Poly.PointCount - 1].z, 2),
                ResourceHelper.GetString("CursorLength"),
                Util.Round(dLength, 2),
                ResourceHelper.GetString("CursorAngle"),
                Util.Round(Util.RadiansToDegrees(dAngle), 2));
        }

        public override void ToggleInputMode()
        {
            // Views are refreshed before the side changes.
            this.UpdateAllViews(ViewUpdateReason.REGULAR);
            // Cycles the stair side through the enum values from the first up to the last, then
            // wraps back to the first.
            this.side += 1;
            // Any value past MIDDLE resets to RIGHT, so the cycle relies on RIGHT and MIDDLE being
            // the lowest and highest values.
            if (this.side > eStairSide.MIDDLE)
            {
                this.side = eStairSide.RIGHT;
            }
        }

        public override Result Finish(bool aborted)
        {
            // The base finish always runs first; its result is returned only when no stair is
            // made.
            Tool.Result result = base.Finish(aborted);
            if (!aborted && this.Poly.Points.Count >= 2)
            {
                // A finish (a double click) creates a stair from two points or more, as Enter
                // does; the picked points are cleared afterwards so the next stair starts empty.
                CreateStair();
                this.Poly.Points.Clear();
                return Result.FINISH;
            }
            else
            {
                // Points are dropped on abort or with fewer than two points, so the next input
                // starts empty.
                this.Poly.Points.Clear();
                return result;
            }
        }

        public override Result OnKeyDown(
            object sender,
            KeyEventArgs e,
            IViewMapGeo viewMap)
        {
            Result result = base.OnKeyDown(sender, e, viewMap);
            // Only the kind of the results is compared, so any finish-kind result triggers
            // creation.
            if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.FINISH))
            {
                if (this.Poly.Points.Count >= 2)
                {
                    CreateStair();
                    this.Poly.Points.Clear();
                    return Result.FINISH;
                }
                else return Result.OK;
            }
            else if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.USER_ABORT))
            {
                // An abort drops the points and passes the base result on.
                this.Poly.Points.Clear();
            }
            return result;
        }

        public override void Menu_PropertiesClick(object sender, DialogEventArgs e)
        {
            base.Menu_PropertiesClick(sender, e);
        }

        /// <summary>
        /// Mode
        /// </summary>
        public eStairSide Mode
        {
            get { return this.side; }
        }

        public override Result OnMouseUp(
            object sender,
            MouseEventArgs e,
            IViewMapGeo viewMap,
            ContextMenu contextMenu)
        {
            // Only the right button reaches the base handler; the result is always OK, even after
            // a stair is created, so the tool stays active.
            if (e.Button == MouseButtons.Right)
            {
                base.OnMouseUp(sender, e, viewMap, contextMenu);
            }
            else if (this.cursorType == CursorType.TwoPoints && this.Poly.Points.Count >= 2)
            {
                // In TapeWorm mode mouse-up creates nothing here.
                CreateStair();
                this.Poly.Points.Clear();
            }

            return Result.OK;
        }

        #region Private Implementation

        /// <summary>
        /// Init cursor
        /// </summary>
        private void InitCursor()
        {
            cursor = new CursorStair(this);
        }

        /// <summary>
        /// Create the stair
        /// </summary>
        private void CreateStair()
        {
            // The return value records whether 2D drawing was actually disabled, so the finally
            // block re-enables view managers only in that case.
            bool w2 = this.document.DisableAllViewMans(
            ViewManEnableToggleFlags.DRAW2D);
            try
            {
                // Polygon and mode go into a clone so the shared defaults stay unchanged between
                // stairs.
                BaseStairProperties stairProps =
                    (BaseStairProperties)this.properties.Clone();
                stairProps.InputPolygon = new Poly3(this.Poly);
                stairProps.InputMode = this.side;
                BStory storyStair = AECManager.GetStoryFromFoil(this.document, this.foil);
                BaseStair drawStair = new BaseStair(this.document, storyStair, stairProps);

                int iPosBase = AECManager.GetEnvironment(this.document).CurrentBuilding.Stories.IndexOf(storyStair);

                Vector3 v3BasePoint = drawStair.Transformation.Matrix.Origin;
                // we are using first the StaircaseBase to compute optimum rise to run ratio
                // this way we are sure that we are following given rules and stair is still runnable
                StaircaseBase helperStair = new StaircaseBase(stairProps);
                // The walking line length is only available when the helper builds its curves;
                // otherwise the cloned step values reach the dialog unchanged.
                if (helperStair.CreateCurves(true, false))
                {
                    double dOptStepHeight = 0.0d;
                    int iOptStepCount = 0;
                    double dOptStepGoing = 0.0d;

                    // walking line length
                    stairProps.StairLength = helperStair.CurveWalkingLine.Lenght;

                    // compute optimum rise to run ratios
                    if (StaircaseBase.ComputeOptimumRiseToRunRatio(stairProps.StairHeight, stairProps.StairLength, out iOptStepCount, out dOptStepHeight, out dOptStepGoing))
                    {
                        stairProps.StairSteps = iOptStepCount;
                        stairProps.Going = dOptStepGoing;
                        stairProps.StepHeight = dOptStepHeight;
                    }
                }

                // The dialog can still change the computed values; on cancel the unused stair is
                // disposed and nothing is inserted.
                if (
                    DialogResult.OK ==
                    drawStair.ShowDialog(Application.MDIParent as IWin32Window))
                {
                    // The label's text properties come from the stored defaults for BStairText.
                    TextProperties textProps = new TextProperties(typeof(BStairText), 0);
                    textProps.ReadDefaults(new CyGUI.Base.CyDialogDefaultsEventArgs(textProps, false));
                    BStairText textObj = new BStairText(this.document, drawStair, this.currentViewMap.View, textProps);
                    // process creation: the stair and its label go into the plan as one step to undo
                    this.document.DocUndoManager.OpenEntry(Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Inserted, this.undoText);
                    this.document.Insert(drawStair, this.foil, Document.UndoMode.CreateItem);
                    this.document.Insert(textObj, this.foil, Document.UndoMode.CreateItem);
                    this.document.DocUndoManager.CloseEntry();
                    // This call runs after the undo entry is closed.
                    drawStair.CreateAndInsertAperture();
                }
                else
                {
                    drawStair.Dispose();
                }
            }
            catch (Exception e)
            {
                // Exceptions are logged and not rethrown, so callers still clear the points and
                // return their result.
                Logging.Log(this, e);
            }

            finally
            {
                if (w2)
                {
                    // View managers are re-enabled on success, cancel and error alike.
                    this.document.EnableAllViewMans(true);
                }
            }
        }

        #endregion

        /// <summary>
        /// CursorType
        /// </summary>
        public enum CursorType
        {
            /// <summary>
            /// Selects when OnMouseUp creates the stair, as held by the cursorType field.
            /// </summary>
            TwoPoints,
            TapeWorm
        }
    }
}
