/*
 * Moves every movable object of the current story, plus the current building itself, by a
 * horizontal offset picked with the mouse. The reference point is either the centre of the story
 * outline, set in the constructor, or the first click. Mouse moves then keep the shared
 * translation vector current and show it in the options control. A click after the reference is
 * set, or a finishing End result, applies that same translation to each collected object in one
 * MoveObjects call. CalculateAngle measures a point's angle about the fixed z axis from the y
 * axis.
 */
using System;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
    /// <summary>
    /// Moves the whole active story
    /// </summary>
    public class MoveStoryTool : Tool
    {
        /// <summary>
        /// Objects to move, filled once in the constructor; the building is added last.
        /// </summary>
        private readonly BaseObjectCollList objects = new BaseObjectCollList();

        /// <summary>
        /// Fixed axis (z) and reference direction (y) used by CalculateAngle.
        /// </summary>
        private readonly Vector3 axis = new Vector3(0, 0, 1);

        private readonly Vector3 baseAxis = new Vector3(0, 1, 0);

        /// <summary>
        /// A single instance overwritten in place on every mouse move, so Move and the Translation
        /// getter see the latest offset.
        /// </summary>
        protected readonly Vector3 translation = new Vector3();

        private readonly BBuilding building;
        /// <summary>
        /// Null until a reference point exists. TransferPoint, SetStatusbarText and
        /// SetTranslationToolResult all branch on that.
        /// </summary>
        private Vector3 startPoint;

        private Poly3List boundingContours;

        public MoveStoryTool(IViewMap viewMap, Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, bool withReferencePoint)
            : base(doc, foil, undoText, cursor, exclusiveMode)
        {
            // The start view is kept for the 2D fallback in CalculateBoundingContours.
            this.exclusivityMode = ExclusiveMode.MapOnly;
            this.startViewMap = viewMap;

            // For a non-AEC foil nothing is collected, and the building and start point stay
            // unset.
            if (this.foil is BFoilAEC)
            {
                var environment = AECManager.GetEnvironment(this.document);
                this.building = environment.CurrentBuilding;
                this.GetObjectsToMove();
                Poly2 contour = environment.CurrentBuilding.CurrentStory.GetOutlineContour();
                // Without a reference-point pick, the outline centre becomes the start point at
                // once and the first click already moves. Otherwise startPoint stays null and the
                // first click sets it.
                if (!withReferencePoint && contour != null)
                {
                    this.startPoint = new Vector3(contour.GetCenter());
                    this.lastTransferPoint = new Vector3(this.startPoint);
                    this.cursor = new Torvolio.PlugIns.ConstructionalParts.Cursors.ContourCursor(this, this.objects, this.startPoint, contour, 0);

                    // Each offset is the centre minus one vertex, so choosing it lets that vertex
                    // follow the pointer instead of the centre.
                    foreach (var point in contour.Points)
                    {
                        this.toggleOffsets.Add(this.startPoint - new Vector3(point));
                    }

                    this.optionsControl = new ToolMoveBuildingOptionsControl(this, false, false, true);
                }
                else
                {
                    this.cursor = new CursorStandard(this, CursorStandard.CursorType.Arrow);
                }
            }
        }

        protected override Result TransferPoint(Vector3 point)
        {
            base.TransferPoint(point);
            // The first click without a reference point only fixes it and switches to a cursor
            // that previews the objects. It returns Error rather than End, so only a later click
            // reaches Move.
            if (this.startPoint == null)
            {
                this.startPoint = new Vector3(this.currentPoint);
                this.optionsControl = new ToolMoveBuildingOptionsControl(this, false, false, true);
                this.UpdateAllViews(ViewUpdateReason.ObjectManipulation);
                this.cursor = new CursorBaseObject(this, this.objects, this.startPoint);

                this.UpdateAllViews(ViewUpdateReason.ChangeMouseCursor);
                return Result.Error;
            }

            this.Move();
            this.UpdateAllViews(ViewUpdateReason.ObjectManipulation);
            return Result.End;
        }

        public override Result OnMouseMove(object sender, System.Windows.Forms.MouseEventArgs e, IViewMapGeo viewMap)
        {
            var result = base.OnMouseMove(sender, e, viewMap);

            // The translation is recomputed on every mouse move, so the dx and dy fields track the
            // pointer.
            this.SetTranslationToolResult(this.currentPoint);

            var toolMoveBuildingOptionsControl = this.optionsControl as ToolMoveBuildingOptionsControl;
            if (toolMoveBuildingOptionsControl != null)
            {
                toolMoveBuildingOptionsControl.CurrentDX = this.translation.x;
                toolMoveBuildingOptionsControl.CurrentDY = this.translation.y;
            }

            return result;
        }

        /// <summary>
        /// Updates the StatusBar
        /// </summary>
        public override void SetStatusbarText()
        {
            // Only the reference-point prompt is set; once a start point exists, the text is left
            // unchanged.
            if (this.startPoint == null)
            {
                Application.StatusbarText = Torvolio.CyCore.ResourceHelper.GetString("strReferencePoint");
                return;
            }
        }

        public override Result Finish(bool aborted)
        {
            // When not aborted and the base result is of the End kind, the current translation is
            // applied. The method then returns Error unless aborted, in which case the base result
            // is passed on.
            var result = base.Finish(aborted);

            if (!aborted)
            {
                if (ToolStack.Kind(result) == ToolStack.Kind(Result.End))
                {
                    this.Move();
                }
            }

            return aborted ? result : Result.Error;
        }

        public double CalculateAngle(Vector3 point)
        {
            // Returns the angle of point around axis measured from baseAxis, in [0, 2π). With axis
            // z and baseAxis y, start + (1,0,0) gives acos(0) = π/2, and the cross check below
            // turns that into 3π/2. Start + (-1,0,0) stays π/2.
            if (this.startPoint == null || this.axis == null || this.baseAxis == null)
            {
                return 0.0;
            }

            // When the axis is a coordinate axis, that component is dropped, so only the in-plane
            // direction counts.
            Vector3 v = point - this.startPoint;

            if (this.axis.NearEqual(Vector3.unitX))
            {
                v.x = 0.0;
            }
            else if (this.axis.NearEqual(Vector3.unitY))
            {
                v.y = 0.0;
            }
            else if (this.axis.NearEqual(Vector3.unitZ))
            {
                v.z = 0.0;
            }

            // A zero-length in-plane vector gives 0; for example, a point straight above the start
            // point.
            if (v.Normalize() < double.Epsilon)
            {
                return 0.0;
            }

            Vector3 vector3 = this.axis.CrossProduct(this.baseAxis);
            double angle = Math.Acos(this.baseAxis.DotProduct(v));
            while (angle < 0)
            {
                angle += 2 * Math.PI;
            }

            while (angle > (2 * Math.PI))
            {
                angle -= 2 * Math.PI;
            }

            if (angle < double.Epsilon)
            {
                return 0.0;
            }

            // acos alone cannot tell the two sides of baseAxis apart. Here axis × baseAxis =
            // (-1,0,0), so points on the +x side get 2π minus the angle.
            if (vector3.DotProduct(v) < 0.0)
            {
                angle = (2 * Math.PI) - angle;
            }

            return angle;
        }

        private void CalculateBoundingContours()
        {
            // Uses the convex hull of all story outlines at z 0. If there are none, it uses each
            // constructional element's 2D shape in a 2D start view; otherwise the contours stay
            // null.
            var contours = new Poly2List();
            for (int i = 0; i < this.building.Stories.Count; i++)
            {
                var storyOutlineContours = this.building.Stories[i].GetOutlineContours();
                if (storyOutlineContours != null && storyOutlineContours.Count != 0)
                {
                    contours.AddRange(storyOutlineContours);
                }
            }

            if (contours.Count > 0)
            {
                this.boundingContours = new Poly3List();
                this.boundingContours.Add(new Torvolio.CyMath.Geo3D.Poly3(contours.ConvexHull(), 0));
                return;
            }

            var showOn = this.startViewMap.ViewMan as ViewMan2D;
            if (showOn != null)
            {
                this.boundingContours = new Poly3List();
                foreach (IBaseObject element in this.objects)
                {
                    var cElement = element as BConstructionalElement;
                    if (cElement != null)
                    {
                        this.boundingContours.Add(
                            new Torvolio.CyMath.Geo3D.Poly3(((BaseObject)cElement).GetPoly2D(showOn)));
                    }
                }
            }
        }

        private void Move()
        {
            bool doDisable = this.document.DisableAllViewMans(ViewManEnableToggleFlags.Persistent);
            try
            {
                // One copy of the translation per object, so the offset list matches the object
                // list index by index.
                int count = this.objects.Count;
                var translationOffset = new Vector3List(count);
                for (int i = 0; i < count; i++)
                {
                    translationOffset.Add(new Vector3(this.translation));
                }

                // View managers are disabled around the move and re-enabled only if this call
                // disabled them, even if MoveObjects throws.
                this.document.MoveObjects(this.objects, translationOffset, true);
            }
            finally
            {
                if (doDisable)
                {
                    this.document.EnableAllViewMans(true);
                }
            }

            this.UpdateAllViews(ViewUpdateReason.ObjectManipulation);
        }

        /// <summary>
        /// Fills the objects list.
        /// </summary>
        private void GetObjectsToMove()
        {
            this.objects.Clear();

            // Uses the environment's current story and building, not the story of the tool's foil.
            var story = AECManager.GetEnvironment(base.Document).CurrentBuilding.CurrentStory;
            foreach (var storyFoil in story.Foils.BaseObjectList)
            {
                foreach (var baseObject in ((BGroup)(BFoil)storyFoil).BaseObjectList)
                {
                    var realObj = (BaseObject)baseObject;

                    // Many objects, like stair holes, have a parent (to make updating easier if the parent changes)
                    // and it should not be moved
                    var aecObj = realObj as AECElement;
                    if (aecObj != null && aecObj.IsPartOfTree)
                    {
                        continue;
                    }
                    try
                    {
                        // An object counts if it can be moved whole or by its vertices, unless its
                        // mutation parent can be moved in either way. An object whose check throws
                        // is logged and left out.
                        if (realObj.IsMutableBy(Torvolio.CyCore.Modifications.Move) || realObj.IsMutableBy(Torvolio.CyCore.Modifications.MoveVertex))
                        {
                            var mutationParent = realObj.GetMutationParent(Torvolio.CyCore.Modifications.Move | Torvolio.CyCore.Modifications.MoveVertex);
                            if (mutationParent != null)
                            {
                                if (mutationParent.IsMutableBy(Torvolio.CyCore.Modifications.Move) || mutationParent.IsMutableBy(Torvolio.CyCore.Modifications.MoveVertex))
                                {
                                    continue;
                                }
                            }

                            this.objects.Add((IBaseObject)realObj);
                        }
                    }
                    catch (Exception ex)
                    {
                        Logging.Log(this, ex);
                    }
                }
            }

            // And the building must be moved, too
            this.objects.Add((IBaseObject)this.building);
        }

        private void SetTranslationToolResult(Vector3 point)
        {
            // Before a reference point exists, the translation keeps its previous value.
            if (this.startPoint == (Vector3)null)
            {
                return;
            }

            // With the outline centre at (5,5), the toggle offset (5,5) for vertex (0,0) and the
            // pointer at (12,3), the translation is (12,3) − (5,5) + (5,5) = (12,3), which carries
            // that vertex onto the pointer. Setting z to 0 keeps the story at its level.
            this.translation.CopyValuesFrom(point - this.startPoint + this.ToggleOffset);
            this.translation.z = 0.0;
        }

        /// <summary>
        /// Gets the orientation vector.
        /// </summary>
        /// <value>
        /// The orientation vector.
        /// </value>
        public Vector3 Axis
        {
            get
            {
                return this.axis;
            }
        }

        /// <summary>
        /// Gets the base vector.
        /// </summary>
        /// <value>
        /// The base vector.
        /// </value>
        public Vector3 BaseAxis
        {
            get
            {
                return this.baseAxis;
            }
        }

        /// <summary>
        /// Gets the interpolation start point.
        /// </summary>
        /// <value>
        /// The interpolation start point.
        /// </value>
        public Vector3 StartPoint
        {
            get
            {
                return this.startPoint;
            }
        }

        /// <summary>
        /// Gets the translation.
        /// </summary>
        /// <value>
        /// The translation.
        /// </value>
        public Vector3 Translation
        {
            // Returns the live instance, which later mouse moves overwrite.
            get
            {
                return this.translation;
            }
        }
    }
}
