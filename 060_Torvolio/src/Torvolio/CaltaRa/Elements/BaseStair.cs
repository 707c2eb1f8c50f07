/*
 * Builds a stair element from its properties (an input polygon, a stair type and start and end
 * levels) and keeps its solids, its top-view outline, its label text and an optional ceiling hole
 * in step with it. Most edits, transforms and story events end in UpdateStair. UpdateStair runs
 * ConstructSolidGeometry, which computes levels, builds the stair model with NewStairModel and
 * creates the solids. If the _updateAperture flag is set, UpdateStair then reshapes the existing
 * hole or creates a new one. Serialization stores only the story and hole GUIDs, and
 * OnReconstructReferences turns them back into objects after loading.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Elements.Stair.StairMath;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Also serves as the parent of its label text through IChildTextProvider and gives its
    /// top-view outline for snapping through ISnapable.
    /// </summary>
    [Serializable]
    public class BaseStair : AECElement, IChildTextProvider, ISnapable
    {
        /// <summary>
        /// Set only by the deserialization constructor, so every other instance leaves it at
        /// Guid.Empty; it is resolved into _story in OnReconstructReferences.
        /// </summary>
        private readonly Guid _guidStory;
        /// <summary>
        /// Resolved into _aperture in OnReconstructReferences, in the same way as the story GUID.
        /// </summary>
        private readonly Guid _guidAperture;
        /// <summary>
        /// Replaced on every ComputeStairModel call, so it always matches the last geometry build;
        /// it stays null until the first build, which is why many readers below check it first.
        /// </summary>
        private StaircaseBase _stairModel;
        private BStory _story;
        /// <summary>
        /// The ceiling hole cut for the stair, held both here and in the stair's child list;
        /// DeleteAperture and DisconnectAperture drop it in different ways.
        /// </summary>
        private BaseOpening _aperture;
        /// <summary>
        /// Read only by UpdateStair to decide whether the hole is also refreshed;
        /// ApplyDataToObject, story events and CreateAndInsertAperture set or clear it before a
        /// rebuild.
        /// </summary>
        private bool _updateAperture;

        /// <summary>
        /// Uses an as-cast, so a missing entry yields null; the constructors add the properties
        /// first, and most members dereference Props without checking.
        /// </summary>
        internal BaseStairProperties Props => objectProps.GetTypedObject(typeof(BaseStairProperties)) as BaseStairProperties;

        public StaircaseBase StairModel => _stairModel;

        public BStory ParentStory
        {
            get => _story;
            set => _story = value;
        }

        public BaseOpening Aperture
        {
            get => _aperture;
            set => _aperture = value;
        }

        /// <summary>
        /// Materials are prepared before the visualization list is filled from them. The story is
        /// stored before UpdateStair because ConstructSolidGeometry reads ParentStory to compute
        /// levels and to cut the floor block.
        /// </summary>
        public BaseStair(Document doc, BStory story, BaseStairProperties properties)
            : base(doc)
        {
            this.objectProps.Add(properties);
            this.visualizationMaterials.Clear();
            properties.Materials.CloneOrInstantiateVisuMaterials();
            properties.Materials.UpdateVisuMaterials(this.visualizationMaterials);
            this._story = story;
            this.UpdateStair();
        }

        /// <summary>
        /// Builds a stair with no document or story, so ConstructSolidGeometry skips all level and
        /// floor-cut work.
        /// </summary>
        public BaseStair(BaseStairProperties properties)
            : base((Document)null)
        {
            this.objectProps.Add(properties);
            // ConstructSolidGeometry reads the first two and the last two polygon points, so
            // anything shorter than two points is replaced with a default line running 5 units
            // along x.
            if (properties.InputPolygon == null || 
                properties.InputPolygon.PointCount < 2)
            {
                properties.InputPolygon = new Poly3();
                properties.InputPolygon.Points.Add(new Vector3(0.0, 0.0, 0.0));
                properties.InputPolygon.Points.Add(new Vector3(5.0, 0.0, 0.0));
            }
            this.visualizationMaterials.Clear();
            properties.Materials.InstantiateVisuMaterials(true);
            properties.Materials.UpdateVisuMaterials(this.visualizationMaterials);
            properties.SetMaterial();
            this.UpdateStair();
        }

        /// <summary>
        /// Shares the story and hole references with the source and does not rebuild; _stairModel
        /// is not set here, so it stays null until UpdateStair runs, for example from Insert2DRep.
        /// </summary>
        public BaseStair(BaseStair source)
            : base(source)
        {
            this._story = source._story;
            this._aperture = source._aperture;
        }

        /// <summary>
        /// Reads only the two GUIDs, because the referenced story and hole may not have been loaded
        /// yet; the objects are looked up later in OnReconstructReferences.
        /// </summary>
        protected BaseStair(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            this._guidStory = (Guid)info.GetValue("ParentStoryGuid", typeof(Guid));
            this._guidAperture = (Guid)info.GetValue("ApertureGuid", typeof(Guid));
        }

        /// <summary>
        /// Guid.Empty is written when no story or hole is attached.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("ParentStoryGuid", (this._story != null ? this._story.ObjectGuid : Guid.Empty));
            info.AddValue("ApertureGuid", (this._aperture != null ? this._aperture.ObjectGuid : Guid.Empty));
        }

        /// <summary>
        /// Any scale modification is refused; every other modification is allowed.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            if (FlagSet.AnyFlagsSet(modification, Modifications.Scale | Modifications.Scale | 
                                    Modifications.Scale))
            {
                return false;
            }
            return true;
        }

        public override bool ApplyDataToObject(IList dataObjects, 
                                               CyDialogChangeEventArgs eventArgs)
        {
            // The flag is reset first, so an unchanged StairAperture setting leaves the hole alone
            // on the next rebuild. The comparison must happen before base.ApplyDataToObject takes
            // over the data. Only the first data object whose setting differs is needed.
            this._updateAperture = false;
            bool stairAperture = this.Props.StairAperture;
            for (int i = 0; i < dataObjects.Count; i++)
            {
                BaseStairProperties data = dataObjects[i] as BaseStairProperties;
                if (data != null && data.StairAperture != stairAperture)
                {
                    this._updateAperture = true;
                    break;
                }
            }
            return base.ApplyDataToObject(dataObjects, eventArgs);
        }

        /// <summary>
        /// Materials are refreshed for every reason. Without dialog arguments, the stair and hole
        /// are fully rebuilt. Preview only refreshes the visualization. The Data button rebuilds
        /// solids through ConstructSolidGeometry directly, which bypasses UpdateStair and so leaves
        /// the hole untouched. Any other reason changes only the materials.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);
            this.visualizationMaterials.Clear();
            this.Props.Materials.UpdateVisuMaterials(this.visualizationMaterials);
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                this._updateAperture = true;
                this.UpdateStair();
                this.visualizationObject = this.CreateVisualizationObject();
                return;
            }
            switch (eventArgs.EventArgs.Reason)
            {
                case DialogChangeReason.PreviewBtn:
                    this.UpdateVisualizationObject();
                    return;

                case DialogChangeReason.DataBtn:
                    this.ConstructSolidGeometry();
                    this.visualizationObject = 
                        this.CreateVisualizationObject();
                    return;
            }
        }

        /// <summary>
        /// The input polygon is translated separately because ConstructSolidGeometry rebuilds
        /// everything from that polygon and resets the transformation.
        /// </summary>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            base.Move(translation, createUndoEntry);
            this.Props.InputPolygon.Translate(translation);
            this.UpdateStair();
        }

        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            // The base class rotates the element first. Then the input polygon is rotated and
            // rebuilt.
            Matrix4 t = Matrix4.Rotation(center, axis, angle);
            base.Rotate(center, axis, angle, createUndoEntry);
            this.TransformInputPolygon(t);
        }

        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
            // Mirroring reverses handedness, so Left and Right input modes are swapped; NONE and
            // any other value stay as they are.
            if (this.Props.InputMode != eStairSide.NONE)
            {
                if (this.Props.InputMode == eStairSide.Left)
                {
                    this.Props.InputMode = eStairSide.Right;
                }
                else if (this.Props.InputMode == eStairSide.Right)
                {
                    this.Props.InputMode = eStairSide.Left;
                }
            }
            base.Mirror(center, axis, createUndoEntry);
        }

        /// <summary>
        /// Same Left/Right swap as the center-and-axis overload, for mirroring across a plane.
        /// </summary>
        public override void Mirror(Plane plane, bool createUndoEntry)
        {
            if (this.Props.InputMode != eStairSide.NONE)
            {
                if (this.Props.InputMode == eStairSide.Left)
                {
                    this.Props.InputMode = eStairSide.Right;
                }
                else if (this.Props.InputMode == eStairSide.Right)
                {
                    this.Props.InputMode = eStairSide.Left;
                }
            }
            base.Mirror(plane, createUndoEntry);
        }

        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            // As in Rotate, the base class transforms first here, and the input polygon follows
            // afterwards.
            base.Transform(matrix, createUndoEntry);
            this.TransformInputPolygon(matrix);
        }

        /// <summary>
        /// Shared by Rotate and Transform: the polygon is changed in place, and then the stair is
        /// rebuilt from it.
        /// </summary>
        internal void TransformInputPolygon(Matrix4 m)
        {
            this.Props.InputPolygon.Transform(m);
            this.UpdateStair();
        }

        /// <summary>
        /// Unlike CloneUndo, the copy gets a new GUID so it can live beside the original.
        /// </summary>
        public override object Clone()
        {
            BaseStair stair = new BaseStair(this);
            stair.objectGuid = Guid.NewGuid();
            return stair;
        }

        /// <summary>
        /// origs and copies are parallel lists, so this copy's index finds its original stair;
        /// without one, the result is false. If that stair's label text is not already part of the
        /// copy, a clone of the text is added to both lists at matching positions. If the clone
        /// cannot prepare itself, both entries are removed again.
        /// </summary>
        public override bool PrepareForCopying(bool notifyDereferencedObjects,
                                               BaseObjectCollList origs, 
                                               BaseObjectCollList copies)
        {
            bool result = base.PrepareForCopying(notifyDereferencedObjects, 
                                                 origs, copies);
            if (result)
            {
                int index = copies.IndexOf(this);
                BaseStair baseStair = ((index >= 0) ? 
                                      (origs[index] as BaseStair) : null);
                if (baseStair == null)
                {
                    return false;
                }
                BStairText bStairText = baseStair.FindStairText();
                if (bStairText == null)
                {
                    return result;
                }
                if (origs.Contains(bStairText))
                {
                    return result;
                }
                BStairText clone = null;
                // Only a text that accepts XY translation is cloned; otherwise clone stays null
                // and nothing is added.
                if (bStairText.IsMutableBy(Modifications.TranslateXY))
                {
                    clone = (bStairText.Clone() as BStairText);
                }
                if (clone != null)
                {
                    // The Tag links the cloned text back to its original.
                    clone.Tag = bStairText;
                    origs.Add(bStairText);
                    copies.Add(clone);
                    if (clone.PrepareForCopying(false,
                                                origs, copies))
                    {
                        CopyObjectsEventArgs copyObjectsEventArgs =
                            new CopyObjectsEventArgs(copies);
                        // The event receives the whole copies list, which now includes the text
                        // clone.
                        baseStair.Document.FireObjectsCopyingEvent(copyObjectsEventArgs);
                    }
                    else
                    {
                        origs.Remove(bStairText);
                        copies.Remove(clone);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Keeps the original GUID, unlike Clone, so the undo copy can stand in for the same
        /// object.
        /// </summary>
        public override object CloneUndo()
        {
            return new BaseStair(this);
        }

        /// <summary>
        /// In the top view, the stair model draws its steps and landings; if no model can be built,
        /// the upward faces of the solids are drawn instead. Other views get the generic solid
        /// representation. Any exception is logged, and the view is left as far as it got.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            try
            {
                if (viewMan is ViewManTopView)
                {
                    if (this._stairModel == null)
                    {
                        this.UpdateStair();
                    }
                    if (this._stairModel != null)
                    {
                        Poly3List polys = new Poly3List();
                        StairStepBaseCollection steps =
                            this._stairModel.GetSteps(new StairStepBase(null, 0));
                        // A null step collection ends drawing for this view, with no fallback to
                        // the solid faces.
                        if (steps == null)
                        {
                            return;
                        }
                        foreach (StairStepBase stairStepBase in steps)
                        {
                            Poly2 poly = stairStepBase.GetPoly2();
                            // Polygons with two points or fewer enclose no area and are skipped.
                            if (poly != null && poly.Points.Count > 2)
                            {
                                poly.Closed = true;
                                polys.Add(new Poly3(poly));
                            }
                        }
                        LandingStaircaseBase landingStaircaseBase = 
                            this._stairModel as LandingStaircaseBase;
                        if (landingStaircaseBase != null)
                        {
                            // Only arc elements tagged with a LandingElement add a landing
                            // outline; other elements are ignored.
                            foreach (CurveBaseEle curveBaseEle in
                                landingStaircaseBase.ArcElements)
                            {
                                LandingElement landingElement = 
                                    curveBaseEle.Tag as LandingElement;
                                if (landingElement != null)
                                {
                                    Poly2 poly2 = 
                                        landingElement.GetPoly2(landingStaircaseBase);
                                    if (poly2 != null && poly2.PointCount > 2)
                                    {
                                        polys.Add(new Poly3(poly2));
                                    }
                                }
                            }
                        }
                        new StairReplacementDraw(viewMan, 
                                                 this, 
                                                 this._stairModel).Insert2DRepReplacementViewTypes(polys);
                        return;
                    }
                    LineProperties drawProps = LineProperties.Default;
                    HatchFillProperties hatch = HatchFillProperties.Empty;
                    this.CreateCustomDrawProps(ref drawProps, ref hatch);
                    foreach (Solid solid in this.solids)
                    {
                        foreach (Poly3Ex polygon in solid.FacesPolys())
                        {
                            // Only faces whose normal points up by more than 0.0001 in z are
                            // drawn, such as tread tops; vertical and downward faces are skipped.
                            if (polygon.GetPolygonPlane().Normal.z > 0.0001)
                            {
                                viewMan.InsertPoly3Ex(this, polygon, drawProps, hatch, 
                                               V2DObjectBehaviorFlags.Selectable | 
                                               V2DObjectBehaviorFlags.SelectByHatch);
                            }
                        }
                    }
                }
                else
                {
                    this.InsertSolid2DRep(viewMan, LineProperties.Default, 
                                          HatchFillProperties.Empty);
                }
            }
            catch (Exception message)
            {
                Logging.Log(this, message);
            }
        }

        /// <summary>
        /// In the top view, the outline runs along the whole left border and the whole right border
        /// of the model. If that fails, the base outline is used, and after that the input polygon
        /// projected along Z.
        /// </summary>
        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            if (this._stairModel != null && viewMan is ViewManTopView)
            {
                try
                {
                    Poly2 poly = StairStepBase.GetPoly2(0.0, 0.0,
                        this._stairModel.CurveBorderLeft.Lenght,
                        this._stairModel.CurveBorderLeft,
                        0.0, this._stairModel.CurveBorderRight.Lenght,
                        this._stairModel.CurveBorderRight);
                    if (poly != null)
                    {
                        // A negative signed area means the points run clockwise; reverting them
                        // gives every returned outline the same counter-clockwise order.
                        if (poly.SignedArea < 0.0)
                        {
                            poly.Revert();
                        }
                        poly.Closed = true;
                        return poly;
                    }
                }
                catch (Exception message)
                {
                    Logging.Log(this, message);
                }
            }
            Poly2 result = base.GetPoly2D(viewMan);
            if (result == null && viewMan is ViewManTopView)
            {
                try
                {
                    return new Poly2(this.Props.InputPolygon, Util.AxisType.Z);
                }
                catch (Exception message2)
                {
                    Logging.Log(this, message2);
                    return null;
                }
            }
            return result;
        }

        /// <summary>
        /// Every case except Plural returns the singular string.
        /// </summary>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                case TypeNameCase.Singular:
                    return ResourceHelper.GetString("strStair");
                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strStairs");
                case TypeNameCase.NoCase:
                    return ResourceHelper.GetString("strStair");
                default:
                    return ResourceHelper.GetString("strStair");
            }
        }

        /// <summary>
        /// The pages are added first; then data, defaults and preview events are all marked as not
        /// handled by the application for this dialog.
        /// </summary>
        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            args.PageDialog.Text = ResourceHelper.GetString("strStair");
            IList result = this.AddDialogPages(args);
            args.PageDialog.DataEventHandling = 
                PageEventHandlingType.NotHandledByAplication;
            args.PageDialog.DefaultsEventHandling = 
                PageEventHandlingType.NotHandledByAplication;
            args.PageDialog.PreviewEventHandling = 
                PageEventHandlingType.NotHandledByAplication;
            return result;
        }

        protected override void OnBaseObjectNotification(BaseObjectEventArgs e)
        {
            base.OnBaseObjectNotification(e);
            AECElement aecElement = e.Sender as AECElement;
            // Only notifications from this stair's own child elements are handled.
            if (aecElement != null && aecElement.Parent == this)
            {
                switch (e.Description)
                {
                    case BaseObjectEventDescription.Deleted:
                    case BaseObjectEventDescription.Removed:
                        // When a child opening is deleted or removed, it is unlinked and disposed,
                        // and StairAperture is switched off so later rebuilds do not create a new
                        // hole.
                        if (aecElement is BaseOpening)
                        {
                            this.DetachChildElement(aecElement);
                            this.RemoveChildElement(aecElement, false);
                            this.DeleteAperture();
                            Props.StairAperture = false;
                        }
                        break;

                    case BaseObjectEventDescription.Added:
                        // An added opening is adopted only if the stair has no hole and its hole
                        // setting is off; adopting it switches the setting on.
                        if (this._aperture == null && !Props.StairAperture && aecElement is BaseOpening)
                        {
                            this._aperture = aecElement as BaseOpening;
                            Props.StairAperture = true;
                            // The inside contour is in the opening's local coordinates;
                            // transforming it by the opening's matrix gives story positions for
                            // the ceiling lookup at its center.
                            Poly2 poly2D = this._aperture.GetOpeningPoly2(BaseOpening.OpeningContourType.Inside);
                            poly2D.Transform(this._aperture.Transformation.Matrix);
                            BaseCeiling ceilingAtOpeningPos = this.GetCeilingAtPos(poly2D);
                            if (ceilingAtOpeningPos == null)
                            {
                                break;
                            }
                            AECManager.ChangeElement(ceilingAtOpeningPos, false);
                            BaseHole baseHole = this._aperture as BaseHole;
                            if (baseHole != null)
                            {
                                baseHole.AddOpeningToFloorAbove();
                            }
                        }
                        break;

                    case BaseObjectEventDescription.Inserting:
                    case BaseObjectEventDescription.Inserted:
                        // A reactive insert puts the existing hole back into the ceiling and the
                        // floor above. Otherwise, the hole setting is switched off and the stair
                        // is rebuilt with the flag cleared, so no hole is made.
                        if (e.Reactive)
                        {
                            BaseHole baseHole = this._aperture as BaseHole;
                            if (baseHole != null)
                            {
                                // The ceiling takes back the hole it let go with the stair, as CreateAndInsertAperture gave it.
                                BaseCeiling ceilingAtOpeningPos = this.GetCeilingAtPos(this.GetAperturePoly());
                                ceilingAtOpeningPos?.AddOpening(baseHole);
                                AECManager.ChangeElement(ceilingAtOpeningPos, false);
                                baseHole.AddOpeningToFloorAbove();
                            }
                        }
                        else
                        {
                            Props.StairAperture = false;
                            this._updateAperture = false;
                            this.UpdateStair();
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// On deletion, the hole is removed from the document without undo. On Added or
        /// ObjectUndoInserted, any hole left by the replaced stair is removed, and then this stair
        /// builds its own hole fresh.
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs e)
        {
            base.UpdateModified(e);
            switch (e.Description)
            {
                case BaseObjectEventDescription.Deleted:
                    if (this._aperture != null)
                    {
                        Document.Remove(this._aperture, Document.UndoMode.NONE);
                    }
                    break;
                case BaseObjectEventDescription.Added:
                case BaseObjectEventDescription.ObjectUndoInserted: // Undo and Redo of a change put the stair's copy in its place (the replaced stair as data)
                    // Saved before the replaced stair's hole is removed, because that removal
                    // turns the setting off on this copy.
                    bool stairAperture = Props.StairAperture;
                    if (e.Reactive && e.Data != null)
                    {
                        BaseStair baseStair = e.Data as BaseStair;
                        baseStair = baseStair?.Aperture != null ? baseStair : null; // a stair with no ceiling over it has no opening to take away
                        if (baseStair != null && baseStair.Props.StairAperture)
                        {
                            Document.Remove(baseStair.Aperture, 
                                            Document.UndoMode.NONE, 
                                            true, true);
                        }
                    }
                    Props.StairAperture = stairAperture; // that opening, handed to this copy as its child, switched it off as it went
                    // Finds the first child that is an opening; it is removed only when the stair
                    // holds no hole reference, so a stray inherited opening is not kept.
                    BaseOpening other = null;
                    foreach (IAECElement childElement in Children)
                    {
                        AECElement aecElement = (AECElement)childElement;
                        if (aecElement is BaseOpening)
                        {
                            other = (BaseOpening)aecElement;
                            break;
                        }
                    }
                    if (this._aperture == null && other != null)
                    {
                        this.RemoveChildElement(other, false);
                    }
                    // Clearing the flag makes UpdateStair rebuild only the geometry, so
                    // CreateAndInsertAperture creates the hole once, right after.
                    this._updateAperture = false;
                    this.UpdateStair();
                    this.CreateAndInsertAperture();
                    break;
            }
        }

        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
            // Group objects skip the GUID lookup and keep their current story and hole references.
            if (!base.IsGroupObject)
            {
                this._story = this.Document.FindBaseObjectByGuid(this._guidStory) as BStory;
                this._aperture = this.Document.FindBaseObjectByGuid(this._guidAperture) as BaseOpening;
            }
            this.visualizationMaterials.Clear();
            this.Props.Materials.UpdateVisuMaterials(this.visualizationMaterials);
        }

        /// <summary>
        /// After loading, the geometry is rebuilt. If the stair has no label text yet, one is
        /// created once the whole document has loaded, by OnDocumentLoaded, which then unsubscribes
        /// itself.
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            this.UpdateStair();
            if (this.FindStairText() == null)
            {
                Application.DocManager.DocumentLoaded += this.OnDocumentLoaded;
            }
        }

        public override ISceneNode GetVisualizationObject()
        {
            // Records whether a node existed before the base call creates one, so only a newly
            // created node gets UpdateVisualizationObject.
            var flag = base.visualizationObject == null;
            ISceneNode visualizationObject = base.GetVisualizationObject();
            if (flag)
            {
                this.UpdateVisualizationObject();
            }
            return visualizationObject;
        }

        /// <summary>
        /// Any existing visualization is disposed and the solids are cleared before rebuilding,
        /// because the geometry below replaces both completely.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            if (base.visualizationObject != null)
            {
                this.DisposeVisualizationObject(false);
            }
            base.ClearSolidGeometry();
            BaseStairProperties properties = this.Props;
            // The start point is moved arrowSize along the first segment; the end point is later
            // moved back arrowSize along the last segment. Levels are sampled at these inset
            // points.
            Vector2 vector = new Vector2(properties.InputPolygon.Points[0]);
            Vector2 vector2 = new Vector2(properties.InputPolygon.Points[1]) - vector;
            vector2.Normalize();
            vector += vector2 * arrowSize;
            if (this.ParentStory != null)
            {
                int num = properties.InputPolygon.PointCount - 1;
                Vector2 endPoint = new Vector2(properties.InputPolygon.Points[num]);
                Vector2 beforeEndPoint = new Vector2(properties.InputPolygon.Points[num - 1]);
                vector2 = endPoint - beforeEndPoint;
                vector2.Normalize();
                endPoint -= vector2 * arrowSize;
                // With LevelChangeable, LevelEnd is the adjacent story's floor level at the end
                // point minus this story's level at the start point. For example, 2.80 − 0.05
                // gives 2.75. Without an adjacent story, LevelEnd is the story height.
                BStory adjacentStory = ParentStory.Building.GetAdjacentStory(ParentStory, true);
                if (properties.LevelChangeable)
                {
                    if (adjacentStory != null)
                    {
                        double num2 = 
                            this.ParentStory.LevelAtPos(vector, StoryLevelType.FinishedFloorEvenWithoutRoom, false);
                        double value = 
                            adjacentStory.LevelAtPos(
                                endPoint, StoryLevelType.FinishedFloorEvenWithoutRoom, false);
                        properties.LevelEnd = value - num2;
                    }
                    else
                    {
                        properties.LevelEnd = ParentStory.Height;
                    }
                }
            }
            // If the model cannot compute, the solids stay cleared and the transformation is left
            // unchanged.
            if (this.ComputeStairModel(properties))
            {
                SolidCollList solidCollList = this._stairModel.CreateSolids();
                if (solidCollList != null)
                {
                    this.solids.AddRange(solidCollList);
                }
                if (this.ParentStory != null)
                {
                    // Builds a box of 4 × StairWidth square and 2 units thick, centered on the
                    // inset start point. For example, StairWidth 1.0 gives a 4 × 4 × 2 box.
                    Solid solid = new Solid();
                    double num3 = properties.StairWidth * 4.0;
                    double num4 = 2.0;
                    double num5;
                    // If LevelStart is within 1e-5 of zero, the box top sits at
                    // −FloorHeightPreset. Otherwise it sits at LevelStart, because the box spans
                    // from num5 to num5 + 2.
                    if (Math.Abs(properties.LevelStart) < 1.0E-05)
                    {
                        num5 = -(this.ParentStory.Props.FloorHeightPreset + num4);
                    }
                    else
                    {
                        num5 = -(-properties.LevelStart + num4);
                    }
                    solid.Box(new Vector3(num3, num3, num4));
                    solid.Translate(-(num3 / 2.0), -(num3 / 2.0), num5);
                    // At this point vector2 holds the last segment's direction, set above, and the
                    // box turns about z by the negative of its Atan2 angle.
                    solid.Rotate(0.0, 0.0, -Util.Atan2(vector2.y, vector2.x));
                    solid.Translate(new Vector3(vector));
                    int index = properties.InputPolygon.PointCount - 1;
                    vector = new Vector2(properties.InputPolygon.Points[index]);
                    vector2 = new Vector2(properties.InputPolygon.Points[index - 1]) - vector;
                    vector2.Normalize();
                    this._stairModel.CutStartAndEnd(solid, null);
                    // vector now holds the last input point, so every solid is raised by the
                    // story's finished floor level sampled there.
                    double height = 
                        this.ParentStory.LevelAtPos(vector,
                            StoryLevelType.FinishedFloorEvenWithoutRoom, false);
                    foreach (Solid solid2 in this.solids)
                    {
                        solid2.Translate(0.0, 0.0, height);
                    }
                    // The transformation is reset and moved to the input polygon's center at that
                    // same height.
                    base.transformation.Reset();
                    Vector3 vector2D = new Vector3(properties.InputPolygon.GetCenter());
                    vector2D.z = height;
                    base.transformation.Move(vector2D);
                }
            }
        }

        public override bool IsHandledByAECManagerIntersection()
        {
            return true;
        }

        /// <summary>
        /// The old hole reference is dropped without being removed, the new story is taken, and the
        /// flag follows StairAperture. With no hole reference, UpdateStair then creates a fresh
        /// hole.
        /// </summary>
        public override void OnNewStoryInserted(BStory story, double offset)
        {
            base.OnNewStoryInserted(story, offset);
            this.DisconnectAperture();
            this._story = story;
            this._updateAperture = this.Props.StairAperture;
            this.UpdateStair();
        }

        public override void AfterNewStoryInserted(BStory story)
        {
            base.AfterNewStoryInserted(story);
            // Creates the hole only if the rebuild in OnNewStoryInserted did not.
            if (this._aperture == null)
            {
                this.CreateAndInsertAperture();
            }
        }

        public override void OnStoryHeightChanged(BStory story, double offset)
        {
            base.OnStoryHeightChanged(story, offset);
            // The rise is spread evenly over the step count. For example, a story height of 2.75
            // with 16 steps gives a step height of 0.171875.
            this.Props.StepHeight = story.Height / this.Props.StairSteps;
            this.UpdateStair();
            // The hole is rebuilt from scratch because the clear height used for its outline has
            // changed.
            this.CreateAndInsertAperture();
            this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Modified, null); // its label shows the new rise
        }

        public override void OnFoilLevelChanged(BStory story, double offset)
        {
            base.OnFoilLevelChanged(story, offset);
            this.UpdateStair();
        }

        /// <summary>
        /// Places the label at p1 of the walking line's first edge after Extend(0.08, 0.08).
        /// Without a walking line of at least two points, the label goes to the stair's
        /// translation.
        /// </summary>
        public Vector3 GetAutoPosition(int childTextIndex)
        {
            if (this._stairModel != null && StairModel.CurveWalkingLine != null)
            {
                Poly2 pointsXY = this._stairModel.CurveWalkingLine.GetPointsXY();
                if (pointsXY.PointCount >= 2)
                {
                    Line2 edge = pointsXY.GetEdge(0);
                    edge.Extend(0.08, 0.08);
                    return new Vector3(edge.p1);
                }
            }
            return base.transformation.ExtractTranslate();
        }

        /// <summary>
        /// Step count, then step height and going, each multiplied by 100 and rounded to one
        /// decimal. For example, 16 steps, height 0.171875 and going 0.27 give "16 x 17.2/27".
        /// </summary>
        public string GetAutoText(int childTextIndex)
        {
            string str = this.Props.StairSteps.ToString();
            string str2 = 
                Util.Round(100.0 * this.Props.StepHeight, 1).ToString();
            string str3 = 
                Util.Round(100.0 * this.Props.Going, 1).ToString();
            return str + " x " + str2 + "/" + str3;
        }

        /// <summary>
        /// The direction angle of the first walking-line segment, less 90°. Results above 90° get
        /// 180° added, and results below −90° get 180° taken away. For example, a segment along +y
        /// (90°) gives 0, and one at 45° gives −45°. Without a walking line, the angle is 0.
        /// </summary>
        public double GetAutoAngle(int childTextIndex)
        {
            if (this._stairModel != null && StairModel.CurveWalkingLine != null)
            {
                Poly2 pointsXY = _stairModel.CurveWalkingLine.GetPointsXY();
                if (pointsXY.PointCount < 2)
                {
                    return 0.0;
                }
                double angle = pointsXY[1].SubtractNormalized(pointsXY[0]).Angle;
                double num = Util.DegreesToRadians(-180.0);
                double num2 = Util.DegreesToRadians(-90.0);
                double num3 = Util.DegreesToRadians(90.0);
                double num4 = Util.DegreesToRadians(180.0);
                double num5 = angle - num3;
                if (num5 > num3)
                {
                    num5 += num4;
                }
                else if (num5 < num2)
                {
                    num5 += num;
                }
                return num5;
            }
            return 0.0;
        }

        public HAlignment GetAutoHAlign(int childTextIndex)
        {
            return HAlignment.HACenter;
        }

        /// <summary>
        /// The label is centered vertically when the first segment's angle is zero or positive, and
        /// bottom-aligned when it is negative. With no walking line the angle stays 0, which gives
        /// center alignment.
        /// </summary>
        public VAlignment GetAutoVAlign(int childTextIndex)
        {
            double angle = 0.0;
            if (this._stairModel != null && StairModel.CurveWalkingLine != null)
            {
                Poly2 pointsXY = StairModel.CurveWalkingLine.GetPointsXY();
                if (pointsXY.PointCount >= 2)
                {
                    angle = 
                        pointsXY[1].SubtractNormalized(pointsXY[0]).Angle;
                }
            }
            if (angle > 0.0 || Util.NearEqual(angle, 0.0))
            {
                return VAlignment.VACenter;
            }
            return VAlignment.VABottom;
        }

        /// <summary>
        /// Only 2D views get snap geometry, which is the GetPoly2D outline lifted to a Poly3.
        /// </summary>
        public IGeo3D GetSnapGeo(ViewMan viewMan = null)
        {
            if (!(viewMan is ViewMan2D))
            {
                return null;
            }
            return new Poly3(GetPoly2D((ViewMan2D)viewMan));
        }

        public bool CheckValid(ISnapable otherSnabObject)
        {
            return true;
        }

        public List<Type> IncludeSnapTypes => null;

        public SnapOptions SnapOptions => SnapOptions.LINE;

        public Vector3List RestrictedDirs => null;

        /// <summary>
        /// Creates the label with the default text properties for BStairText and inserts it on the
        /// stair's foil without undo. It then fires Modified and unsubscribes, so it runs once for
        /// each subscription made in OnReconstructSolidGeometry.
        /// </summary>
        private void OnDocumentLoaded(DocumentEventArgs e)
        {
            TextProperties properties = 
                new TextProperties(typeof(BStairText));
            properties.ReadDefaults(new CyDialogDefaultsEventArgs(properties, false));
            BStairText text = new BStairText(base.objectDocument, this, Application.ActiveView, 
                           properties);
            base.objectDocument.Insert(text, this.Foil, Document.UndoMode.NONE);
            base.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Modified, null);
            Application.DocManager.DocumentLoaded -= this.OnDocumentLoaded;
        }

        /// <summary>
        /// Searches this stair's story for a ceiling at the polygon's center point; returns null
        /// when the document has no environment.
        /// </summary>
        private BaseCeiling GetCeilingAtPos(Poly2 _poly)
        {
            BEnvironment environment = AECManager.GetEnvironment(this.Document);
            if (environment == null)
            {
                return null;
            }
            return environment.GetObjectAtPos(ObjectSearchScope.GivenObject, 
                                               (BaseObject)this._story, 
                                               typeof(BaseCeiling), 
                                               _poly.GetCenter()) as BaseCeiling;
        }

        private bool ComputeStairModel(BaseStairProperties _props)
        {
            // StairHeight is overwritten only when the level difference exceeds
            // DefaultOpeningExtrudeFaces; otherwise it keeps its earlier value.
            if (_props.LevelEnd - _props.LevelStart > DefaultOpeningExtrudeFaces)
            {
                _props.StairHeight = _props.LevelEnd - _props.LevelStart;
            }
            this._stairModel = BaseStair.NewStairModel(_props);
            if (!this._stairModel.Compute())
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// The central rebuild. Exceptions are logged and not rethrown, so constructors, transforms
        /// and event handlers carry on. An existing hole is reshaped, and a missing one is created,
        /// only when the flag is set.
        /// </summary>
        private void UpdateStair()
        {
            try
            {
                this.ConstructSolidGeometry();
                if (this._updateAperture)
                {
                    if (this._aperture != null)
                    {
                        this.UpdateAperture();
                    }
                    else
                    {
                        this.CreateAndInsertAperture();
                    }
                }
            }
            catch (Exception message)
            {
                Logging.Log(this, message);
            }
        }

        private void UpdateAperture()
        {
            // With the hole setting off, any existing hole is removed from the document without
            // undo and disposed.
            if (!this.Props.StairAperture)
            {
                if (this._aperture != null)
                {
                    this.Document.Remove(this._aperture, Document.UndoMode.NONE, false, true);
                    this.DeleteAperture();
                }
                return;
            }
            Poly2 aperturePoly = this.GetAperturePoly();
            if (aperturePoly == null)
            {
                return;
            }
            // View managers are disabled while the hole is edited; the finally block re-enables
            // them only if this call was the one that disabled them.
            bool viewMansDisabled = this.Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
            try
            {
                this.Document.ViewManRemove(this._aperture, false);
                Vector2 center = aperturePoly.GetCenter();
                // The outline is shifted so its center is at the origin. For example, a center at
                // (3, 2) moves to (0, 0), and (3, 2) goes into the hole's transformation instead.
                aperturePoly.Translate(-center.x, -center.y);
                this._aperture.ElementContour.Clear();
                this._aperture.ElementContour.Origin.CopyValuesFrom(aperturePoly.Points[0]);
                this._aperture.ElementContour.AddPoly(aperturePoly);
                BBox2 box = this._aperture.ElementContour.GetBBox();
                // Width and height come from the bounding box of the recentered contour.
                this._aperture.Width = box.Width;
                this._aperture.Height = box.Height;
                // The old z is kept so the hole stays at its height in the ceiling; only x and y
                // follow the new center.
                Vector3 position = this._aperture.Transformation.ExtractTranslate();
                position.x = center.x;
                position.y = center.y;
                this._aperture.Transformation.Reset();
                this._aperture.Transformation.Move(position);
                this._aperture.ConstructSolidGeometry();
                BaseObjectEventArgs modifiedArgs = 
                    new BaseObjectEventArgs(this._aperture, BaseObjectEventDescription.Modified, null);
                this._aperture.UpdateModified(modifiedArgs);
                this.Document.ViewManInsert(this._aperture, false);
            }
            finally
            {
                if (viewMansDisabled)
                {
                    this.Document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Disposes the hole without removing it from the document; callers that need it gone do
        /// that removal themselves.
        /// </summary>
        public void DeleteAperture()
        {
            if (this._aperture == null)
            {
                return;
            }
            this._aperture.ClearSolidGeometry();
            this._aperture.Dispose();
            this._aperture = null;
        }

        /// <summary>
        /// Always disposes any current hole first. One that is still in a foil is detached and
        /// removed. With no reference, the stair takes the last BaseHole found among its children,
        /// because the loop does not stop early.
        /// </summary>
        public void CreateAndInsertAperture()
        {
            if (this._aperture?.Foil != null)
            {
                this.RemoveChildElement(this._aperture, false); // the stair neither hears its old hole go nor brings it back
                this.Document.Remove(this._aperture, Document.UndoMode.NONE, false, true); // the ceiling and the floor above let it go
            }
            else if (this._aperture == null)
            {
                foreach (var childElement in Children)
                {
                    BaseHole childHole = childElement as BaseHole;
                    if (childHole != null)
                    {
                        this._aperture = childHole;
                    }
                }
            }
            if (this._aperture != null)
            {
                this._aperture.ClearSolidGeometry();
                this._aperture.Dispose();
                this._aperture = null;
            }
            // A new hole is built only when StairAperture is on and a document, foil, environment,
            // valid outline, story and ceiling are all found; otherwise the stair is left with no
            // hole.
            if (!Props.StairAperture)
            {
                return;
            }
            if (this.Document == null || Foil == null || AECManager.GetEnvironment(Document) == null)
            {
                return;
            }
            Poly2 aperturePoly = this.GetAperturePoly();
            if (aperturePoly == null || !aperturePoly.IsValid)
            {
                return;
            }
            Vector2 center = aperturePoly.GetCenter();
            // A missing story is found from the foil object, or else from the foil GUID.
            if (this._story == null)
            {
                BFoil foil = Foil;
                if (foil != null)
                {
                    _story = AECManager.GetStoryFromFoil(Document, foil);
                }
                else
                {
                    _story = AECManager.GetStoryFromFoil(this.Document, FoilGuid);
                }
            }
            if (_story == null)
            {
                return;
            }
            BaseCeiling ceilingAtOpeningPos = this.GetCeilingAtPos(aperturePoly);
            if (ceilingAtOpeningPos == null)
            {
                return;
            }
            aperturePoly.Translate(-center.x, -center.y);
            BaseOpeningElementContour baseOpeningElementContour = 
                new BaseOpeningElementContour();
            baseOpeningElementContour.Origin.CopyValuesFrom(aperturePoly.Points[0]);
            baseOpeningElementContour.AddPoly(aperturePoly);
            var basePropertiesList = 
                Application.BaseProps.FindBasePropertiesList(typeof(BaseHole));
            // If no BaseHole property set is registered, a ceiling-type set is added so the hole
            // constructor has properties to use.
            if (basePropertiesList.Count == 0)
            {
                basePropertiesList.Add(new BaseHoleProperties(HoleType.Ceiling));
            }
            var transform = new Transform3D();
            // The hole's center sits halfway through the ceiling slab. For example, plane z 0,
            // ceiling level 2.5 and thickness 0.2 give z = 2.6.
            transform.Move(new Vector3(center, Foil.WorkingPlane.PlanePoint.z 
                                               + ceilingAtOpeningPos.CeilingProps.Level 
                                               + 0.5 * ceilingAtOpeningPos.CeilingProps.Thickness));
            _aperture = new BaseHole(Document, this, baseOpeningElementContour, 
                                            transform, Vector3.unitZ, 
                                            basePropertiesList, HoleType.Ceiling, 
                                            false);
            this.AddChildElement(this._aperture, false);
            ceilingAtOpeningPos.AddOpening(this._aperture);
            this.Document.Insert(_aperture, Foil, Document.UndoMode.NONE); // no undo entry of its own (as its removal above): Undo of the stair takes it along
            AECManager.ChangeElement(ceilingAtOpeningPos, false); // cuts the new hole into the ceiling, as for an adopted opening (Added)
            BaseHole baseHole = this._aperture as BaseHole;
            if (baseHole != null)
            {
                baseHole.AddOpeningToFloorAbove();
            }
            // From now on, UpdateStair reshapes this hole through UpdateAperture instead of
            // creating another one.
            this._updateAperture = true;
        }

        /// <summary>
        /// Drops only the reference; the hole stays in the document and in the child list.
        /// </summary>
        public void DisconnectAperture()
        {
            this._aperture = null;
        }

        public Poly2 GetAperturePoly()
        {
            Poly2 result = new Poly2();
            try
            {
                if (AECManager.GetEnvironment(Document) == null)
                {
                    return null;
                }
                // The clear height is the story height minus the ceiling and floor presets. For
                // example, 2.75 − (0.25 + 0.10) gives 2.40, which is passed to the model's
                // aperture outline.
                double ceilingHeightPreset = this._story.Props.CeilingHeightPreset;
                double floorHeightPreset = this._story.Props.FloorHeightPreset;
                double height = this._story.Height - (ceilingHeightPreset + floorHeightPreset);
                result = StairModel.AperturePoly(height);
            }
            catch
            {
                // Any exception, including a missing story, falls back to a closed outline made of
                // the left border points followed by the right border points in reverse order.
                result.Points.AddRange(this.StairModel.CurveBorderLeft.GetPointsXY().Points);
                Poly2 poly = new Poly2();
                poly.Points.AddRange(this.StairModel.CurveBorderRight.GetPointsXY().Points);
                for (int i = poly.Points.Count - 1; i >= 0; i--)
                {
                    result.Points.Add(poly.Points[i]);
                }
                result.Closed = true;
            }
            return result;
        }

        /// <summary>
        /// Scans the objects on the stair's foil and returns the first BStairText whose parent is
        /// this stair; returns null when the stair has no foil.
        /// </summary>
        public BStairText FindStairText()
        {
            if (this.objectFoil == null)
            {
                return null;
            }
            foreach (IBaseObject baseObject in this.objectFoil.BaseObjectList)
            {
                BStairText bStairText = baseObject as BStairText;
                if (bStairText != null && bStairText.Parent == this)
                {
                    return bStairText;
                }
            }
            return null;
        }

        public Solid GetReplacementSolid(double offset, double addHeight, bool aboveStair)
        {
            SolidCollList solidCollList;
            Solid result = 
                this._stairModel.ReplacementSolid(offset, addHeight, 
                                                   aboveStair, out solidCollList);
            // The solid is returned only when the model's out list is null or empty; otherwise the
            // result is null.
            if (solidCollList != null && solidCollList.Count > 0)
            {
                return null;
            }
            return result;
        }

        public static StaircaseBase NewStairModel(BaseStairProperties props)
        {
            try
            {
                // Maps each stair type to a model class; any type not listed gets a straight
                // flight. If a constructor throws, the exception is logged and null is returned.
                switch (props.StairType)
                {
                    case eStairType.WoodenStaircase:
                    case eStairType.WinderQuaterTurning: // the structure page's winder (wooden) stair without landing
                        return new WoodenFlightStaircase(props);
                    case eStairType.SolidStaircase:
                        return new StraightFlight(props);
                    case eStairType.WoodenLanding:
                    case eStairType.WinderStraight: // the structure page's winder landing variant
                    case eStairType.stWinder: // the landing tool's wooden landing stair
                        return new L_WoodenTraditional(props);
                    case eStairType.SolidLanding:
                    case eStairType.stStraight: // the landing tool's solid landing stair
                        return new L_SolidStair(props);
                    default:
                        return new StraightFlight(props);
                }
            }
            catch (Exception message)
            {
                Logging.Log(null, message);
                return null;
            }
        }
    }
}
