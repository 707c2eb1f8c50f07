/*
 * Cuts holes into ceilings as a click-driven tool. The constructor sets up property list 1 for
 * BaseHole, makes ceilings visible in the active view, and builds a BaseHole cursor object with a
 * HoleCursor that shows its opening solid. UpdateCursor draws the hole outline while a ceiling is
 * under the mouse. On each click, TransferPoint clones the cursor hole, moves the clone to the
 * current point, inserts it into the document and the ceiling, and then adds the opening to the
 * floor above.
 */
using System;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Ceiling;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
    /// <summary>
    /// Loch in Decke.
    /// </summary>
    /// <remarks>
    /// Optimiert!
    /// </remarks>
    public class HoleCeilingTool : CeilingElementTool
    {
        public HoleCeilingTool(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, 1)
        {
            BasePropertiesCollList propsList = Application.BaseProps.FindBasePropertiesList(typeof(BaseHole), 1);

            // An empty list gets a default classic-hole property set, so the hole built below
            // always has properties.
            if (propsList.Count == 0)
            {
                propsList.Add(new BaseHoleProperties(HoleType.ClassicHole));
            }

            Tool.EnsureVisibiliy(Application.ActiveView, typeof(BaseCeiling));

            BaseHole hole = new BaseHole(doc, null, (BaseOpeningElementContour)null, null, Vector3.unitZ, propsList, HoleType.Ceiling, true);
            
            cursoringObject = hole;
            HoleCursor holeCursor = new HoleCursor(this);

            holeCursor.Cursor3D = hole.OpeningSolid.VisualizationObject(null);
            // "this.cursor" is the tool's field. The cursor parameter only went to the base
            // constructor, and the field is replaced here by the HoleCursor.
            this.cursor = holeCursor;
                
            UpdateCursor();
        }

        protected override void UpdateCursor()
        {
            HoleCursor myCursor = cursor as HoleCursor;
            
            if (myCursor == null)
            {
                return;
            }

            if (insertionCeiling == null)
            {
                myCursor.Lines3DClear();
                myCursor.TypeOfCursor = CursorStandard.CursorType.Plus;
                return;
            }

            BaseHole hole = cursoringObject as BaseHole;

            if (hole == null)
            {
                return;
            }

            // Aktuelle Lochposition abfragen
            Poly3ExList polys = hole.GetOpeningPolys();

            if (polys != null)
            {
                // The outline is turned about the x axis by the XY angle, unlike the door tool,
                // which turns its outline about z.
                polys.Rotate(Vector3.zeroVector, Vector3.unitX, hole.RefNormalRotationXY);
            }

            myCursor.TypeOfCursor = CursorStandard.CursorType.Cross;
            myCursor.Lines3DClear();
            if (polys != null)
            {
                myCursor.Lines3DAddPolys(polys);
            }
        }

        protected override void UpdateCursor3D()
        {
            if (cursoringObject is BaseOpening)
            {
                // When the cursor object is not an opening, the previous 3D cursor stays in place.
                cursor.Cursor3D = ((BaseOpening)cursoringObject).OpeningSolid.VisualizationObject(null);            
            }
        }

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            // Views are updated before the ceiling check, so a click outside a ceiling still
            // refreshes them and then returns Success.
            UpdateAllViews(ViewUpdateReason.ForeignDocument);
            if (insertionCeiling == null)
            {
                return Result.Success;
            }

            bool viewManagersDisabled = document.DisableAllViewMans(ViewManEnableToggleFlags.Interface);

            try
            {
                OnChangingPosition(false);

                BaseHole hole = cursoringObject.Clone() as BaseHole;

                if (hole == null)
                {
                    return Result.ErrorState;
                }

                hole.SetInsertionParent(null);

                document.ViewManRemove(insertionCeiling, false);

                // The hole gets only a move, with no rotation and no toggle offset, so the clone
                // sits exactly at the current point.
                hole.Transformation.Reset();
                hole.Transformation.Move(currentPoint);
                // The clone's opening solid is the cursor's, built at the origin: it is built again at the
                // hole's place before the ceiling cuts it.
                hole.ConstructSolidGeometry();

                document.Insert(hole, foil, undoText);

                insertionCeiling.AddChildElement(hole, false);
                document.ViewManInsert(insertionCeiling, false);
                // The floor above gets the opening only after the hole has become a ceiling child
                // and the ceiling is back in the view managers.
                hole.AddOpeningToFloorAbove();
            }
            catch (Exception x)
            {
                // An exception is logged and not passed on, so the click still returns Success.
                Logging.Log(this, x);
            }
            finally { if (viewManagersDisabled) document.EnableAllViewMans(true); }
            return Result.Success;
        }
    }
}
