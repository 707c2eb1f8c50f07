/*
 * Stretches or moves building elements inside a picked rectangle, in the top view only. The first
 * three clicks define a parallelogram, and CollectHittedObjects then gathers the reshapeable
 * elements with a point inside it. The fourth click sets a reference point; mouse moves then
 * update a horizontal translation that ExtendBuildingCursor reads for its preview. The fifth
 * click, or a non-aborted finish, calls ApplyTranslation, which reshapes each element and resets
 * the tool. While the reference point is pending, the hit elements are shown transparent;
 * SetTransparency turns this on and off.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using FenviVan.MelvaTix.Elements.Roof;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
    public class ExtendBuildingTool : ToolRectangle
    {
        /// <summary>
        /// These flags are passed to every DisableAllViewMans call in this class.
        /// </summary>
        private const ViewManEnableToggleFlags ViewManToggleFlags = (ViewManEnableToggleFlags) 2;

        /// <summary>
        /// Filled by CollectHittedObjects and emptied after each apply. The cursor reads this list
        /// while drawing.
        /// </summary>
        public BaseObjectCollList HittedObjects
        {
            get
            {
                return hittedObjects;
            }
        }

        public Poly3 ChooseRect
        {
            get
            {
                return chooseRect;
            }
        }

        /// <summary>
        /// The same instance is updated in place through CopyValuesFrom, so any reader sees its
        /// current value rather than a snapshot.
        /// </summary>
        public Vector3 Translation
        {
            get
            {
                return translation;
            }
        }

        /// <summary>
        /// Allowed element types are fixed here. Any other type is ignored when collecting, even if
        /// it is reshapeable.
        /// </summary>
        public ExtendBuildingTool(IViewMap viewMap, Document doc, BFoil foil, string undoText, CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode, int nPoints, RectType rectType, bool showOptionsControl, ChooseType chooseType) : base(doc, foil, undoText, cursor, exclusiveMode, nPoints, rectType)
        {
            // This overrides the exclusiveMode argument after it has been passed to the base
            // constructor.
            exclusivityMode = ExclusiveMode.emNone;
            reshapeableTypes.Add(typeof(BaseWall));
            reshapeableTypes.Add(typeof(BaseBearer));
            reshapeableTypes.Add(typeof(BaseRoofShape));
            reshapeableTypes.Add(typeof(BaseSupport));
            reshapeableTypes.Add(typeof(BaseChimney));
            reshapeableTypes.Add(typeof(BaseCeiling));
            showOptions = showOptionsControl;
            objectChooseType = chooseType;
            if (cursor == null)
            {
                CreateDefaultCursor(false);
            }

            startViewMap = viewMap;
        }

        /// <summary>
        /// After three points the status bar prompts for the reference point and shows the current
        /// point rounded to two decimals. For example, x 3.456 is shown as 3.46.
        /// </summary>
        public override void SetStatusbarText()
        {
            if (Count > 2)
            {
                CyCore.Application.StatusbarText = string.Format("{0} x: {1,6:F2}, y: {2,6:F2}, z: {3,6:F2}", ResourceHelper.GetString("strExtendBuildingReferencePoint"), Util.Round(CurrentPoint.x, 2), Util.Round(CurrentPoint.y, 2), Util.Round(CurrentPoint.z, 2));
            }
            else
            {
                base.SetStatusbarText();
            }
        }

        /// <summary>
        /// Count is read after the base call has taken the point, so each block below reacts to the
        /// click just made. Clicks in any view other than the top view are answered with rOK
        /// without being passed to the base.
        /// </summary>
        protected override Result TransferPoint(Vector3 point)
        {
            var isTopView = startViewMap.ViewMan is ViewManTopView;
            Result result;
            if (isTopView)
            {
                result = base.TransferPoint(point);
                try
                {
                    // The fourth corner is Points[2] plus the vector Points[0]−Points[1], which
                    // gives a parallelogram. For P0=(0,0), P1=(4,0) and P2=(4,3), the direction is
                    // (−1,0) with length 4, so the added corner is (0,3) at P2's height.
                    if (Count == 3)
                    {
                        chooseRect.Points.Clear();
                        chooseRect.Points.AddRange(Points);
                        var vector = new Vector2(Points[0] - Points[1]).Normalized();
                        var value = new Vector2(Points[2]);
                        var value2 = value.AddedToPoint(Points[0].GetDistanceTo(Points[1]), vector);
                        chooseRect.Points.Add(new Vector3(value2, Points[2].z));
                        result = Result.rOK;
                        CollectHittedObjects();
                        // If nothing is inside the rectangle, the tool finishes straight away.
                        if (hittedObjects.Count == 0)
                        {
                            result = Result.rFinish;
                        }
                    }

                    // The fourth click is the reference point. The hit elements turn transparent
                    // and the preview cursor replaces the default one.
                    if (Count == 4)
                    {
                        SetTransparency(true);
                        if (showOptions)
                        {
                            optionsControl = new ToolExtendBuildingOptionsControl(this, false, false, true);
                        }

                        UpdateCursor();
                        // The translation starts at zero; UpdateTranslation replaces it with a
                        // delta on the next mouse move.
                        translation.CopyValuesFrom(new Vector3());
                    }

                    // The fifth click moves the elements to where the mouse is.
                    if (Count == 5)
                    {
                        ApplyTranslation();
                        result = Result.rFinish;
                    }
                }
                catch (BaseException)
                {
                }
                catch (Exception ex)
                {
                    // Any other exception is logged. The result keeps whatever value it had when
                    // the exception was thrown; BaseException is swallowed silently in the same
                    // way.
                    Logging.Log(this, "TransferPoint", ex, LoggingType.ltError);
                }
            }
            else
            {
                result = Result.rOK;
            }

            return result;
        }

        /// <summary>
        /// Once the reference point exists, each mouse move recomputes the translation and shows
        /// its components in the options control, if one was created.
        /// </summary>
        public override Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
        {
            var result = base.OnMouseMove(sender, e, viewMap);
            if (Count > 3 && Points[3] != null)
            {
                UpdateTranslation(CurrentPoint);
                if (optionsControl != null)
                {
                    var toolExtendBuildingOptionsControl = optionsControl as ToolExtendBuildingOptionsControl;
                    if (toolExtendBuildingOptionsControl != null)
                    {
                        toolExtendBuildingOptionsControl.CurrentDX = translation.x;
                        toolExtendBuildingOptionsControl.CurrentDY = translation.y;
                        toolExtendBuildingOptionsControl.CurrentDZ = translation.z;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// A normal finish applies the pending translation. An abort only restores normal
        /// visualization and does not clear the hit list or points here.
        /// </summary>
        public override Result Finish(bool aborted)
        {
            var result = base.Finish(aborted);
            if (!aborted && ToolStack.Kind(result) == ToolStack.Kind(Result.rFinish))
            {
                ApplyTranslation();
            }

            if (aborted)
            {
                SetTransparency(false);
            }

            return result;
        }

        /// <summary>
        /// Computes the translation as the current point minus the reference point plus
        /// ToggleOffset, with the height forced to 0 so elements only move horizontally. For a
        /// reference point (2,2,0), a current point (5,3,1) and a zero offset, the result is
        /// (3,1,0).
        /// </summary>
        public void UpdateTranslation(Vector3 curPoint)
        {
            if (!(chooseRect == null || Points.Count <= 2 || Points[3] == null))
            {
                translation.CopyValuesFrom(curPoint - Points[3] + ToggleOffset);
                translation.z = 0.0;
            }
        }

        /// <summary>
        /// Reshapes every hit element by the current translation and then always resets the tool.
        /// After this, the hit list and points are empty, so a second call reshapes nothing.
        /// </summary>
        private void ApplyTranslation()
        {
            // When the undo manager already has a current entry, the tool only resets and changes
            // no geometry.
            if (document.DocUndoManager.CurrentEntry != null)
            {
                SetTransparency(false);
                hittedObjects.Clear();
                Points.Clear();
                Count = 0;
                UpdateCursor();
            }
            else
            {
                // The view managers are re-enabled in the finally block only if this call disabled
                // them.
                bool viewMansDisabled = document.DisableAllViewMans(ViewManToggleFlags);
                try
                {
                    var baseObjectCollList = new BaseObjectCollList();
                    var list = new List<BaseObjectEventDataReshaped>();
                    foreach (IBaseObject baseObject in hittedObjects)
                    {
                        var baseObject2 = (BaseObject) baseObject;
                        var reshapeable = baseObject2 as IReshapeable;
                        if (reshapeable != null)
                        {
                            var geometricData = reshapeable.GeometricData;
                            if (geometricData != null)
                            {
                                var line = geometricData as Line3;
                                if (line != null)
                                {
                                    var line2 = new Line3(geometricData as Line3);
                                    var line3 = new Line3(line2);
                                    // A line inside on both ends moves as a whole. Otherwise only
                                    // the endpoint inside the rectangle moves, which stretches the
                                    // element.
                                    if (chooseRect.IsPointInside(line2.p1, true, true) && chooseRect.IsPointInside(line2.p2, true, true))
                                    {
                                        line3.Translate(translation);
                                    }
                                    else
                                    {
                                        if (chooseRect.IsPointInside(line2.p1, true, true))
                                        {
                                            line3.p1.Translate(translation);
                                        }
                                        else
                                        {
                                            if (chooseRect.IsPointInside(line2.p2, true, true))
                                            {
                                                line3.p2.Translate(translation);
                                            }
                                        }
                                    }

                                    // Objects and their old/new geometry pairs are added together,
                                    // so index i in both lists refers to the same element in the
                                    // loop below.
                                    baseObjectCollList.Add(baseObject2);
                                    list.Add(new BaseObjectEventDataReshaped(line2, line3));
                                }
                                else
                                {
                                    // Only the polygon vertices inside the rectangle move, so a
                                    // slab outline is stretched along the rectangle's edge.
                                    var poly = geometricData as Poly3;
                                    if (poly != null)
                                    {
                                        var poly2 = new Poly3(geometricData as Poly3);
                                        var poly3 = new Poly3(poly2);
                                        for (var pointIndex = 0; pointIndex < poly2.PointCount; pointIndex++)
                                        {
                                            var vector = poly2.Points[pointIndex];
                                            if (chooseRect.IsPointInside(vector, true, true))
                                            {
                                                poly3.Points[pointIndex].Translate(translation);
                                            }
                                        }

                                        baseObjectCollList.Add(baseObject2);
                                        list.Add(new BaseObjectEventDataReshaped(poly2, poly3));
                                    }
                                    else
                                    {
                                        // A point element is moved unconditionally, because
                                        // collection only kept it if it lay inside the rectangle.
                                        var vector2 = geometricData as Vector3;
                                        if (vector2 != null)
                                        {
                                            var vector3 = new Vector3(geometricData as Vector3);
                                            var vector4 = new Vector3(vector3);
                                            vector4.Translate(translation);
                                            baseObjectCollList.Add(baseObject2);
                                            list.Add(new BaseObjectEventDataReshaped(vector3, vector4));
                                        }
                                    }
                                }
                            }
                        }
                    }

                    for (int i = 0; i < baseObjectCollList.Count; i++)
                        document.ReshapeObject((BaseObject)baseObjectCollList[i], list[i], true);
                }
                finally
                {
                    // Runs even if a reshape throws, so transparency, hits, points and the cursor
                    // are always reset.
                    SetTransparency(false);
                    hittedObjects.Clear();
                    Points.Clear();
                    Count = 0;
                    UpdateCursor();
                    if (viewMansDisabled)
                    {
                        document.EnableAllViewMans(true);
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds the hit list and minLevel from the environment's buildings. Nothing happens
        /// without at least three rectangle points or without an environment.
        /// </summary>
        private void CollectHittedObjects()
        {
            if (!(chooseRect == null || chooseRect.PointCount <= 2))
            {
                hittedObjects.Clear();
                var baseEnvironment = AECManager.GetEnvironment(document);
                if (baseEnvironment != null)
                {
                    // Starts high so the first story or foil level replaces it; if no story
                    // matches, it stays at 10000.
                    minLevel = 10000.0;
                    foreach (BBuilding baseBuilding in baseEnvironment.Buildings)
                    {
                        // CurrentStory and CurrentBuilding both limit the search to the current
                        // building. Only CurrentStory further limits it to that building's current
                        // story.
                        if (objectChooseType == ChooseType.AllBuildings || baseBuilding == baseEnvironment.CurrentBuilding)
                        {
                            foreach (BStory baseStory in baseBuilding.Stories)
                            {
                                if (objectChooseType != ChooseType.CurrentStory || baseStory == baseBuilding.CurrentStory)
                                {
                                    minLevel = Util.Min(minLevel, ((AECModelNode) baseStory).Level);
                                    foreach (IBaseObject baseObject in baseStory.Foils.BaseObjectList)
                                    {
                                        var bfoil = (BFoil) baseObject;
                                        minLevel = Util.Min(minLevel, bfoil.WorkingPlane.PlanePoint.z);
                                        foreach (IBaseObject baseObject2 in ((BGroup) bfoil).BaseObjectList)
                                        {
                                            var baseObject3 = (BaseObject) baseObject2;
                                            // An element counts only if its type is registered, it
                                            // is reshapeable and it accepts translation.
                                            if (reshapeableTypes.Contains(baseObject3.GetType()))
                                            {
                                                var reshapeable = baseObject3 as IReshapeable;
                                                if (reshapeable != null && reshapeable.IsModifiableBy(ReshapeModifications.Translation))
                                                {
                                                    var geometricData = reshapeable.GeometricData;
                                                    if (geometricData != null)
                                                    {
                                                        var line = geometricData as Line3;
                                                        if (line != null)
                                                        {
                                                            // A line is hit if either endpoint is inside, which
                                                            // is what lets ApplyTranslation stretch it.
                                                            if (chooseRect.IsPointInside(line.p1, true, true) || chooseRect.IsPointInside(line.p2, true, true))
                                                            {
                                                                hittedObjects.Add(baseObject3);
                                                            }
                                                        }
                                                        else
                                                        {
                                                            var poly = geometricData as Poly3;
                                                            if (poly != null)
                                                            {
                                                                // The break keeps a polygon with several vertices
                                                                // inside from being added more than once.
                                                                foreach (Vector3 point in poly.Points)
                                                                {
                                                                    if (chooseRect.IsPointInside(point, true, true))
                                                                    {
                                                                        hittedObjects.Add(baseObject3);
                                                                        break;
                                                                    }
                                                                }
                                                            }
                                                            else
                                                            {
                                                                var vector = geometricData as Vector3;
                                                                if (vector != null)
                                                                {
                                                                    if (chooseRect.IsPointInside(vector, true, true))
                                                                    {
                                                                        hittedObjects.Add(baseObject3);
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Each constructional element is removed from the view managers, has its transparency flag
        /// changed, and is inserted again, so its visualization is rebuilt with the new flag.
        /// </summary>
        private void SetTransparency(bool toggle)
        {
            var viewMansDisabled = document.DisableAllViewMans(ViewManToggleFlags);
            try
            {
                foreach (IBaseObject baseObject in hittedObjects)
                {
                    var baseObject2 = (BaseObject) baseObject;
                    var baseConstructionalElement = baseObject2 as BConstructionalElement;
                    if (baseConstructionalElement != null)
                    {
                        document.ViewManRemove(baseObject2, false);
                        baseConstructionalElement.TransparentVisualization = toggle;
                        document.ViewManInsert(baseObject2, false);
                    }
                }
            }
            finally
            {
                if (viewMansDisabled)
                {
                    document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// The default cursor is used until there is a reference point and at least one hit. After
        /// that, a new ExtendBuildingCursor is created each time, anchored at Points[3].
        /// </summary>
        private void UpdateCursor()
        {
            if (Points.Count <= 3 || hittedObjects == null || hittedObjects.Count <= 0)
            {
                CreateDefaultCursor(false);
            }
            else
            {
                UpdateAllViews(ViewUpdateReason.urName);
                var extendBuildingCursor = new ExtendBuildingCursor(this, Points[3], minLevel);
                cursor = extendBuildingCursor;
                UpdateAllViews(ViewUpdateReason.urAll);
            }
        }

        private readonly bool showOptions;

        private ChooseType objectChooseType;

        /// <summary>
        /// The lowest story level or foil working-plane height met during collection; it sets the
        /// preview cursor's base level.
        /// </summary>
        private double minLevel;

        private BaseObjectCollList hittedObjects = new BaseObjectCollList();

        /// <summary>
        /// Holds the three picked points plus the computed fourth corner. Each collection and
        /// reshape tests points against it.
        /// </summary>
        private Poly3 chooseRect = new Poly3();

        private Vector3 translation = new Vector3();

        private TypeList reshapeableTypes = new TypeList();

        /// <summary>
        /// Sets the search scope used by CollectHittedObjects.
        /// </summary>
        public enum ChooseType
        {
            CurrentStory,
            CurrentBuilding,
            AllBuildings
        }
    }
}
