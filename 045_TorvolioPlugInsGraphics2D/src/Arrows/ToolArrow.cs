/*
 * Builds arrow objects from two picked points: the base two-point tool gathers points, and when a
 * second one arrives TransferPoint calls CreateArrow, then resets the counter so the next click
 * starts a new arrow. CreateArrow converts the start and end points to world coordinates through
 * the start view's 2D view manager, builds the arrow polygon and inserts it into the document. A
 * single properties object, exposed through Properties, is shared by the properties dialog and
 * arrow creation.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Windows.Forms;
using Application = Torvolio.CyCore.Application;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.PlugIns.Graphics2D.Arrows
{
    public class ToolArrow : ToolTwoPoints
    {
        public enum CursorType
        {
            TwoPoints,
            TwoPointsSequenced,
        }

        /// <summary>
        /// Taken from the application's registered defaults for BaseArrow with id 0, or newly
        /// created if none are found; it is the only entry of propertiesList.
        /// </summary>
        BaseArrowProperties arrowProperties;
        BasePropertiesCollList propertiesList;
        protected CursorType theCursorType;
        protected Result finishResult;

        public ToolArrow(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, false)
        {
            restrictToWorkingPlane = false;
            theCursorType = CursorType.TwoPoints;

            arrowProperties = (BaseArrowProperties)Application.BaseProps.FindBaseProperties(typeof(BaseArrow), 0) ?? new BaseArrowProperties(typeof(BaseArrow), 0);
            propertiesList = new BasePropertiesCollList();
            propertiesList.Add(arrowProperties);

            // Replaces the cursor given to the base constructor with an arrow cursor bound to this
            // tool; ApplyProperties reinitializes it after property changes.
            this.cursor = new CursorArrow(this);
        }

        protected override Result TransferPoint(Vector3 point)
        {
            // The base call's result is discarded; this override always returns OK.
            base.TransferPoint(point);
            // For example, the first click gives Count 1 and the second gives Count 2, so an arrow
            // runs from startPoint to this point, and the reset makes a third click begin a new
            // arrow.
            if (Count == 2)
            {
                CreateArrow(point);
                count = 0;
            }
            return Result.OK;
        }

        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            Result keyDown = base.OnKeyDown(sender, e, viewMap);
            // A YesPointFree result from the base is turned into OK before it reaches the caller.
            if (keyDown == Result.YesPointFree) return Result.OK;
            if (ToolStack.Kind(keyDown) == ToolStack.Kind(Result.OK))
            {
                // With no point pending, an open tool options window is closed.
                if (Count == 0 && optionsControl != null)
                    Application.CloseToolOptionsWindow();
            }
            return keyDown;
        }

        public override Result OnMouseUp(object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
        {
            // Only right-button releases reach the base handler; other releases are swallowed and
            // still report OK.
            if (e.Button == MouseButtons.Right)
                base.OnMouseUp(sender, e, viewMap, contextMenu);
            return Result.OK;
        }

        public override void OnPropertiesChanged(int caseID, DialogEventArgs e)
        {
            if (e.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                ApplyProperties();
            }
        }

        public override void Menu_PropertiesClick(object sender, DialogEventArgs e)
        {
            BasePropertiesCollList list = Properties;
            if (list != null)
                e.DialogResult = list.ShowDialog(Application.MDIWindow);
            OnPropertiesChanged(0, e);
        }

        void CreateArrow(Vector3 e)
        {
            UpdateAllViews(ViewUpdateReason.General);

            bool viewSpecific = false;
            ViewMan2D viewMan2D = startViewMap.ViewMan as ViewMan2D;
            if (viewMan2D != null)
                viewSpecific = viewMan2D.PrefersViewSpecific;

            BaseArrow baseArrow = null;
            try
            {
                // The start view's active foil takes precedence over the current view's foil.
                BFoil foil = (CurrentViewMap.ActiveFoil as BFoil);
                if (StartViewMap != null)
                    foil = (StartViewMap.ActiveFoil as BFoil);

                BaseArrowProperties baseArrowProperties = Properties.GetTypedObject(typeof(BaseArrowProperties)) as BaseArrowProperties ?? new BaseArrowProperties(typeof(BaseArrow), 0);
                baseArrowProperties.StartPoint = new Vector2(viewMan2D.ViewManCtoWC(startPoint));
                // Clearing AnglePoint leaves only the start and end points to shape the polygon.
                baseArrowProperties.AnglePoint = null;
                baseArrowProperties.EndPoint = new Vector2(viewMan2D.ViewManCtoWC(e));
                Poly3 poly = new Poly3(BaseArrow.GetArrowPoly2D(baseArrowProperties, baseArrowProperties.StartPoint, baseArrowProperties.EndPoint, null));
                if (poly == null)
                    return;

                baseArrow = new BaseArrow(document, viewSpecific, poly, baseArrowProperties);
                // View-specific arrows go exclusively into the start view map, others into the
                // chosen foil, both under undoText.
                if (baseArrow.IsViewSpecific)
                    document.InsertExclusively(baseArrow, startViewMap, undoText);
                else
                    document.Insert(baseArrow, foil, undoText);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                // If the arrow was already inserted, one undo entry is dropped and the object
                // removed, so a failure leaves no partial arrow behind.
                if (baseArrow != null)
                {
                    IBaseObject obj = document.FindBaseObjectByGuid(baseArrow.ObjectGuid);
                    if (obj != null)
                    {
                        document.DocUndoManager.RemoveOneEntry();
                        document.Remove(obj as BaseObject, Document.UndoMode.Action);
                    }
                }
            }
        }

        void ApplyProperties()
        {
            // Views are refreshed, the arrow cursor is reinitialized with the new settings, then
            // selection views are refreshed.
            UpdateAllViews(ViewUpdateReason.General);
            if(cursor is CursorArrow)
                ((CursorArrow)cursor).Initialize();
            UpdateAllViews(ViewUpdateReason.Selection);
        }

        public override BasePropertiesCollList Properties
        {
            // Returns the list built in the constructor, so CreateArrow reads the values the
            // dialog edited.
            get { return propertiesList; }
        }
    }
}
