/*
 * Models a flat panel that takes its outline from a polygon in 3D and gets its holes from the
 * elements it was created from. The outline is `contours[0][0]`, and `contours[0][1..]` are the
 * holes. `Props.Contours` keeps one `SurfaceContour` settings entry for each of these polygons, at
 * the same index. `UpdateOpenings` first rebuilds the hole lists from parent openings, dormers,
 * parent surfaces and walls that lie in the same plane. `ConstructSolidGeometry` then reads those
 * lists, moves every contour into the plane's local frame, sweeps the outline by `Thickness`,
 * subtracts the holes and moves everything back to world space. Move, mirror, rotate, reshape,
 * data edits and the custom menu task all end by calling these two steps in that order, directly
 * or through `OnUpdateOpenings`.
 */
namespace Torvolio.CaltaRa.Elements
{
    using Torvolio.CaltaRa.Elements.Surfaces;
    using Torvolio.CaltaRa.Materials;
    using Torvolio.CaltaRa.Model;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.Hatchures;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyCore.V2D;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyRoof;
    using Torvolio.CySolid;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Attributes;
    using Torvolio.CyVisu.Public;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using AxisType = global::Torvolio.CyMath.Util.AxisType;
    using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;

    /// <summary>
    /// Version 4 is also written into `ObjectVersion` by `GetObjectData`. The same keys are read
    /// back by the streaming constructor, so both places must stay in step.
    /// </summary>
    [Serializable]
    [ClassVersion(4)]
    public class BaseSurfaceArea : AECElement, IReshapeable, ICustomTaskProvider, ISnapable
    {
        /// <summary>
        /// Holds +1 for a normal panel and -1 for an inverted one. It sets `Inverted` on new
        /// `SurfaceContour` entries, which swaps the border sides in `OffsetContourEdges`.
        /// </summary>
        private readonly int direction;
        private const int CurrentClassVersion = 4;
        private readonly double legacyValue;
        /// <summary>
        /// The first entry must exist and hold the outline at index 0, because nearly every method
        /// reads `contours[0][0]` without checking.
        /// </summary>
        private readonly Poly3ExList contours;
        /// <summary>
        /// Used to match walls and openings by normal and by `D`. Move, Mirror and Rotate recompute
        /// it from `contours[0]`, and `OnReconstructReferences` fills it in when it is null.
        /// </summary>
        private Plane surfacePlane;
        /// <summary>
        /// Holds two points that define the texture direction. `ConstructSolidGeometry` fills them
        /// and turns them into `TextureMatrixInverted`.
        /// </summary>
        private Vector3[] textureMatrixPoints;
        /// <summary>
        /// Is false for new and copied-from-new panels and true for streamed ones unless the stream
        /// says otherwise. It selects which of the two texture point rules `ConstructSolidGeometry`
        /// uses.
        /// </summary>
        private readonly bool oldTextureMatrix;
        /// <summary>
        /// Holds the offset already applied to the contours. `ApplyOffset` moves them only by the
        /// gap between this value and `Props.Offset`.
        /// </summary>
        private double oldOffset;
        /// <summary>
        /// The first GUID also becomes the `RefGuid` of the outline's settings entry, and dormer
        /// holes are gathered only while that GUID is being processed.
        /// </summary>
        protected readonly List<System.Guid> parentGuids;

        /// <summary>
        /// Leaves the contour list empty and the document null. Anything that reads `contours[0]`
        /// therefore needs the list filled first.
        /// </summary>
        public BaseSurfaceArea()
            : base((Document)null)
        {
            this.direction = 1;
            this.contours = new Poly3ExList();
            this.parentGuids = new List<System.Guid>();
        }

        public BaseSurfaceArea(global::Torvolio.CyCore.Document doc, Poly3ExList contours, BasePropertiesCollList propsList, List<System.Guid> parentGuids, Plane plane)
            : base(doc)
        {
            this.direction = 1;
            this.contours = new Poly3ExList();
            this.parentGuids = new List<System.Guid>();
            // These two assignments replace the fresh lists with the caller's own list objects.
            // Later changes the caller makes to them show up in this panel.
            this.contours = contours;
            this.parentGuids = parentGuids;
            // Only parents the document can find get a reference. GUIDs that are not found stay in
            // `parentGuids` but are silently skipped here.
            if (parentGuids.Count > 0 && doc != null)
            {
                foreach (System.Guid objectGuid in parentGuids)
                {
                    BaseObject obj2 = doc.FindBaseObjectByGuid(objectGuid) as BaseObject;
                    if (obj2 != null)
                    {
                        base.AddReferenceTo(obj2);
                    }
                }
            }
            this.surfacePlane = plane;
            // A horizontal outline, whose normal is near +Z, is never inverted. This line throws
            // if `contours` has no first polygon.
            if (contours[0][0].GetPolygonPlane().Normal.NearEqual(Vector3.unitZ))
            {
                this.direction = 1;
            }
            else
            {
                // Maps a copy of the outline into the local frame of its plane, so its lowest Y
                // can be compared with a level.
                Poly3 poly = new Poly3(contours[0][0]);
                poly.Transform(contours[0].GetPolygonPlane().CreateInverseMatrix());
                if (parentGuids.Count > 0 && doc != null)
                {
                    BaseObject obj3 = doc.FindBaseObjectByGuid(parentGuids[0]) as BaseObject;
                    // Starts from the first parent's working-plane level. If that parent cannot be
                    // found, it falls back to the active foil, and the search over the other
                    // parents below is skipped.
                    double z = (obj3 != null) ? obj3.Foil.WorkingPlane.PlanePoint.z : global::Torvolio.CyCore.Application.ActiveFoil.WorkingPlane.PlanePoint.z;
                    if (obj3 != null)
                    {
                        // This loop takes the lowest level among the parents that can be found.
                        for (int j = 1; j < parentGuids.Count; j++)
                        {
                            BaseObject parent = doc.FindBaseObjectByGuid(parentGuids[j]) as BaseObject;
                            if (parent != null && parent.Foil.WorkingPlane.PlanePoint.z < z)
                            {
                                z = parent.Foil.WorkingPlane.PlanePoint.z;
                            }
                        }
                    }
                    // Both sides are rounded to 4 decimals first. For example, a lowest local Y of
                    // 2.49996 rounds to 2.5. Against a parent level of 3.0 that is lower, so the
                    // panel becomes inverted.
                    if (Util.Round(poly.GetPointMin(AxisType.Y).y, 4) < Util.Round(z, 4))
                    {
                        this.direction = -1;
                    }
                }
            }
            // Each non-null property block is cloned, so this panel does not share dialog data
            // with the caller's list. Null entries are dropped.
            foreach (BaseProperties properties in propsList)
            {
                if (properties != null)
                {
                    base.objectProps.Add((BaseProperties)((CyDialogData)properties).Clone());
                }
            }
            // Index 0 of `Props.Contours` becomes the outline's entry. It uses the first parent
            // GUID, or a new default `Guid` when there are no parents.
            BaseSurfaceProperties props = this.Props;
            if (props != null)
            {
                SurfaceContour item = new SurfaceContour((parentGuids.Count > 0) ? parentGuids[0] : new System.Guid()) {
                    Inverted = this.direction == -1
                };
                props.Contours.Add(item);
            }
        }

        /// <summary>
        /// Makes a copy for undo and duplication. Contours are copied polygon by polygon, and the
        /// texture points array is cloned, so editing the copy does not move the source.
        /// </summary>
        public BaseSurfaceArea(BaseSurfaceArea source)
            : base(source)
        {
            this.direction = 1;
            this.contours = new Poly3ExList();
            this.parentGuids = new List<System.Guid>();
            // Visualization materials are cleared and rebuilt from cloned material settings before
            // the geometry fields are copied.
            base.ClearVisualizationMaterials();
            base.Properties.CopyValuesFrom(source.Properties);
            this.Props.Materials.CloneOrInstantiateVisuMaterials();
            this.Props.Materials.UpdateVisuMaterials(this.visualizationMaterials);
            foreach (Poly3Ex ex in source.contours)
            {
                this.contours.Add(new Poly3Ex(ex));
            }
            this.direction = source.direction;
            this.legacyValue = source.legacyValue;
            this.surfacePlane = new Plane(source.surfacePlane);
            this.parentGuids.AddRange(source.parentGuids);
            this.oldOffset = source.oldOffset;
            this.oldTextureMatrix = source.oldTextureMatrix;
            this.textureMatrixPoints = source.textureMatrixPoints != null ? (Vector3[])source.textureMatrixPoints.Clone() : null;
        }

        /// <summary>
        /// Reads every stored entry by name. Unknown names are ignored, and missing ones keep the
        /// defaults set just above.
        /// </summary>
        public BaseSurfaceArea(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
            this.direction = 1;
            this.contours = new Poly3ExList();
            this.parentGuids = new List<System.Guid>();
            // Defaults to true, so streams without an `OldTextureMatrix` entry use the older
            // texture point rule.
            this.oldTextureMatrix = true;
            foreach (System.Runtime.Serialization.SerializationEntry entry in info)
            {
                switch (entry.Name)
                {
                    case "Direction":
                        this.direction = (int) entry.Value;
                        break;

                    case "Plane":
                        this.surfacePlane = (Plane) entry.Value;
                        break;

                    case "Contours":
                        this.contours = (Poly3ExList) entry.Value;
                        break;

                    // The key spellings must match the ones written in `GetObjectData` exactly, or
                    // the value silently keeps its default.
                    case "TexturMatrix":
                        this.textureMatrixPoints = (Vector3[]) entry.Value;
                        break;

                    case "OldTextureMatrix":
                        this.oldTextureMatrix = (bool) entry.Value;
                        break;

                    case "OldOffset":
                        this.oldOffset = (double) entry.Value;
                        break;

                    case "parentElements":
                        this.parentGuids = (List<System.Guid>) entry.Value;
                        break;
                }
            }
            // Runs after all fields are read, because it needs both the stored `OldOffset` and the
            // `Props.Offset` restored by the base constructor.
            this.ApplyOffset();
        }

        /// <summary>
        /// Every kind of modification is allowed.
        /// </summary>
        public override bool IsMutableBy(Torvolio.CyCore.Modifications modification)
        {
            return true;
        }

        /// <summary>
        /// Draws only in top views, front views and section views, and draws nothing in other 2D
        /// views.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // This is the translation `ConstructSolidGeometry` last stored, which is the centre of
            // the outline in its plane, mapped to world space.
            Vector3 translate = this.transformation.ExtractTranslate();
            if (viewMan is ViewManTopView || ((ViewMan) viewMan).ViewMap is FrontViewMap2D)
            {
                // Clears the cached face polygons, marks the panel's position with a point, and
                // then draws the solid filled with the material's fill style.
                this.FacesPolys.Clear();
                viewMan.InsertPoint(this, translate, global::Torvolio.CyCore.V2D.MarkerProperties.Default, 0);
                base.InsertSolid2DRep(viewMan, this.Props.LineProps, this.Props.Material.FillStyle);
            }
            else if (viewMan is ViewManSection)
            {
                // Section views draw the solid's outline with an empty hatch instead of the
                // material fill.
                base.InsertSolid2DRep(viewMan, this.Props.LineProps, HatchFillProperties.Empty);
            }
        }

        public override void Insert3DRep(ViewMan3D viewMan)
        {
            if (viewMan != null)
            {
                base.Insert3DRep(viewMan);
            }
        }

        protected override void OnApplyingData(ApplyingDataCancelEventArgs cancelEventArgs)
        {
            base.OnApplyingData(cancelEventArgs);
        }

        /// <summary>
        /// The offset is applied before the rest of the data changes, so openings and the solid are
        /// rebuilt from contours that are already at the new offset.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            this.ApplyOffset();
            this.ApplyDataChanges(eventArgs);
        }

        /// <summary>
        /// Moves every contour along the normal of the first contour list's plane. It first maps
        /// the contours into that plane's local frame, shifts them in local Z, and maps them back
        /// with the same matrix. For example, `Offset` 0.3 with `oldOffset` 0.1 shifts them 0.2
        /// along the normal. Changes below 1e-5 are ignored and leave `oldOffset` as it was.
        /// </summary>
        private void ApplyOffset()
        {
            double num = this.Props.Offset - this.oldOffset;
            if (Util.Abs(num) >= 1E-05)
            {
                // The matrix is computed once before any contour moves, so all contour lists use
                // the same frame for the trip there and back.
                Matrix4 inverse = this.contours[0].GetPolygonPlane().CreateInverseMatrix();
                foreach (Poly3Ex ex in this.contours)
                {
                    ex.Transform(inverse);
                }
                this.contours.Translate(new Vector3(0.0, 0.0, num));
                foreach (Poly3Ex ex2 in this.contours)
                {
                    ex2.Transform(inverse.Inverse());
                }
                this.oldOffset = this.Props.Offset;
            }
        }

        /// <summary>
        /// The panel is taken out of the views while holes, materials and geometry are rebuilt, and
        /// then put back.
        /// </summary>
        private void ApplyDataChanges(AppliedDataEventArgs eventArgs)
        {
            this.Document.ViewManRemove(this, true);
            base.OnAppliedData(eventArgs);
            this.UpdateOpenings(false);
            foreach (IAECMaterial material in this.Props.Materials)
            {
                material.UpdateVisuMaterials(this.visualizationMaterials);
            }
            this.Props.Material.UpdateVisuMaterials(this.visualizationMaterials);
            // A missing dialog event, or an appearance change, rebuilds both the solid and the
            // visualization object. A plain value change only refreshes the visualization object.
            // Any other reason rebuilds neither.
            if ((eventArgs == null) || (eventArgs.EventArgs == null))
            {
                this.ConstructSolidGeometry();
                this.visualizationObject = this.CreateVisualizationObject();
            }
            else
            {
                switch (eventArgs.EventArgs.Reason)
                {
                    case DialogChangeReason.AppearanceChanged:
                        this.ConstructSolidGeometry();
                        this.visualizationObject = this.CreateVisualizationObject();
                        break;

                    case DialogChangeReason.ValueChanged:
                        this.UpdateVisualizationObject();
                        break;
                }
            }
            // Re-inserts the panel into the views only if the document still holds it under its
            // GUID.
            if (this.Document.FindBaseObjectByGuid(base.ObjectGuid) != null)
            {
                this.Document.ViewManInsert(this, true);
            }
        }

        /// <summary>
        /// The base call moves the object, but the contours are kept separately and must be
        /// translated too. After that the plane and holes are recomputed from them.
        /// </summary>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            base.Move(translation, createUndoEntry);
            foreach (Poly3Ex ex in this.contours)
            {
                ex.Translate(translation);
            }
            this.surfacePlane = this.contours[0].GetPolygonPlane();
            this.OnUpdateOpenings(null, null);
        }

        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
            base.Mirror(center, axis, createUndoEntry);
            // The mirror line goes through `center` along the right-hand perpendicular of the
            // axis's XY part.
            Line3 line = new Line3(center, new Vector3(new Vector2(axis).PerpendicularedRight()));
            foreach (Poly3Ex ex in this.contours)
            {
                ex.Mirror(line);
                // A reflection reverses the order in which the vertices run around the polygon.
                // `Revert` restores the winding the rest of the code expects.
                ex.Revert();
            }
            this.surfacePlane = this.contours[0].GetPolygonPlane();
            // Each texture transform is mirrored by the same fixed plane, whatever the mirror line
            // is.
            foreach (Transform3D transformd in this.Props.TextureTransformList)
            {
                transformd.Mirror(new Plane(Vector3.unitX, Vector3.unitZ));
            }
            this.OnUpdateOpenings(null, null);
        }

        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            base.Rotate(center, axis, angle, createUndoEntry);
            foreach (Poly3Ex ex in this.contours)
            {
                ex.Rotate(center, axis, angle);
            }
            this.surfacePlane = this.contours[0].GetPolygonPlane();
            this.OnUpdateOpenings(null, null);
        }

        /// <summary>
        /// Returns the plural or genitive name when asked, and the singular name for any other
        /// case.
        /// </summary>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strBaseSurfacePlural");

                case TypeNameCase.Genitive:
                    return ResourceHelper.GetString("strBaseSurfaceGenitive");
            }
            return ResourceHelper.GetString("strBaseSurfaceSingular");
        }

        /// <summary>
        /// Holes are refreshed because `UpdateOpenings` scans the foils of every story, so a new
        /// story can add matching walls.
        /// </summary>
        public override void AfterNewStoryInserted(BStory story)
        {
            base.AfterNewStoryInserted(story);
            this.OnUpdateOpenings(null, null);
        }

        /// <summary>
        /// The undo copy keeps the GUID, so it can stand in for this object. `Clone` below gives
        /// the copy a new GUID.
        /// </summary>
        public override object CloneUndo()
        {
            return new BaseSurfaceArea(this);
        }

        public override object Clone()
        {
            return new BaseSurfaceArea(this) { objectGuid = System.Guid.NewGuid() };
        }

        /// <summary>
        /// Returns null when there is no page dialog. Otherwise the dialog pushes every value
        /// change at once and applies its data when the window is force-closed.
        /// </summary>
        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            if (args.PageDialog == null)
            {
                return null;
            }
            args.PageDialog.Text = ResourceHelper.GetString("strBaseSurfaceTitle");
            IList list = this.AddDialogPages(args);
            args.PageDialog.DataEventHandling = PageEventHandlingType.UpdateEveryValueChange | PageEventHandlingType.ApplyOnForceCloseWindow;
            return list;
        }

        public override ISceneNode GetVisualizationObject()
        {
            // Checks whether a visualization object existed before the base call creates one. Only
            // a newly created object is then refreshed.
            bool flag = this.visualizationObject == null;
            ISceneNode visualizationObject = base.GetVisualizationObject();
            if (flag)
            {
                this.UpdateVisualizationObject();
            }
            return visualizationObject;
        }

        /// <summary>
        /// Clears the old solids and works on `contours` in place. They are mapped into the local
        /// frame of `contours[0]`'s plane and shifted so the outline's centre sits at the origin.
        /// The panel is swept and the holes are cut there, and everything is mapped back.
        /// `contoursInLocalFrame` tracks whether the contours still need that return trip if an
        /// exception is caught.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            base.ClearSolidGeometry();
            if (this.visualizationObject != null)
            {
                this.DisposeVisualizationObject(false);
            }
            foreach (Poly3 poly in this.contours[0].Contours)
            {
                poly.Closed = true;
            }
            Matrix4 inverse = this.contours[0].GetPolygonPlane().CreateInverseMatrix();
            Poly3 poly2 = new Poly3(this.contours[0][0]);
            poly2.Transform(inverse);
            Vector3 vector = new Vector3(poly2.GetCenter());
            // Only the in-plane centre is used. Z is zeroed so the shift never moves contours off
            // the plane.
            Vector3 vector2 = new Vector3(vector.x, vector.y, 0.0);
            bool flag = false;
            bool contoursInLocalFrame = true;
            for (int i = 0; i < this.contours.Count; i++)
            {
                this.contours[i].Transform(inverse);
                this.contours[i].Translate(new Vector3(-vector2.x, -vector2.y, 0.0));
                if (poly2.GetPointMin(AxisType.Y).y < -1E-05)
                {
                    flag = true;
                }
            }
            try
            {
                BaseSurfaceProperties props = this.Props;
                // Index `j` runs over the polygons of `contours[0]` and over `props.Contours`
                // together, so both lists must line up entry for entry.
                for (int j = 0; j < this.contours[0].Contours.Count; j++)
                {
                    Solid solid = new Solid();
                    Poly2 poly3 = new Poly2();
                    foreach (Vector3 vector3 in this.contours[0][j].Points)
                    {
                        poly3.Points.Add(new Vector2(vector3.x, vector3.y));
                    }
                    // Negative winding is set only for the edge offset. The polygon's own winding
                    // is restored right after.
                    poly3.Winding = global::Torvolio.CyMath.Util.WindingRule.Negative;
                    poly3.Closed = true;
                    if ((props.Contours != null) && (props.Contours.Count > 0))
                    {
                        OffsetContourEdges(poly3, props.Contours[j]);
                    }
                    poly3.Winding = this.contours[0][j].Winding;
                    Poly3 poly4 = new Poly3(poly3);
                    if (j == 0)
                    {
                        flag = false;
                        Plane plane = new Plane(poly4);
                        if (flag)
                        {
                            poly4.Revert();
                        }
                        // The outline becomes the base solid, swept along its plane normal by
                        // `Thickness`. All three material slots take the first material's
                        // visualization index.
                        solid.Sweep(poly4, new Vector3(plane.Normal * (flag ? -props.Thickness : props.Thickness)), props.Materials[0].VisuMaterialIndex, props.Materials[0].VisuMaterialIndex, props.Materials[0].VisuMaterialIndex);
                        solid.MaterialInfo = this.Props.Material;
                        this.Solids.Add(solid);
                    }
                    else if ((props.Contours == null) || props.Contours[j].Create)
                    {
                        poly4.Winding = global::Torvolio.CyMath.Util.WindingRule.Positive;
                        // The hole prism is one unit longer than the panel is thick and is shifted
                        // down by half a unit. For example, with thickness 0.2 swept upward it
                        // spans -0.5 to 0.7, so it cuts fully through the panel's 0 to 0.2.
                        solid.Sweep(poly4, new Vector3(0.0, 0.0, flag ? -(props.Thickness + 1.0) : (props.Thickness + 1.0)), props.Materials[0].VisuMaterialIndex, props.Materials[0].VisuMaterialIndex, props.Materials[0].VisuMaterialIndex);
                        solid.Translate(0.0, 0.0, -0.5);
                        this.Solids[0].Difference(solid);
                    }
                }
                // The transformation is rebuilt as "shift back by the centre, then leave the local
                // frame". The same matrix places the solid now and the contours below.
                this.transformation.Reset();
                this.transformation.Move(vector2);
                this.transformation.Transform(inverse.Inverse());
                this.Solids[0].Transform(this.transformation.Matrix);
                // Width and height are measured while the contours are still in the local frame,
                // so they are the outline's extents within its own plane.
                BBox3 box = this.Contours[0][0].GetBBox();
                props.Width = box.Width;
                props.Height = box.Depth;
                if (this.textureMatrixPoints == null)
                {
                    this.textureMatrixPoints = new Vector3[2];
                }
                // Older rule: the contours are first moved back to world space. The two points are
                // taken there at the lowest and highest X, both at the lowest Z.
                if (this.oldTextureMatrix)
                {
                    foreach (Poly3Ex ex2 in this.Contours)
                    {
                        ex2.Transform(this.transformation.Matrix);
                    }
                    contoursInLocalFrame = false;
                    this.textureMatrixPoints[0] = this.Contours[0][0].GetPointMin(AxisType.X);
                    this.textureMatrixPoints[0].z = this.Contours[0][0].GetPointMin(AxisType.Z).z;
                    this.textureMatrixPoints[1] = new Vector3(this.Contours[0][0].GetPointMax(AxisType.X));
                    this.textureMatrixPoints[1].z = this.Contours[0][0].GetPointMin(AxisType.Z).z;
                }
                else
                {
                    // Newer rule: the points are taken in the local frame at the lowest and
                    // highest X, both at the lowest Y. They are then mapped to world space
                    // together with the contours.
                    this.textureMatrixPoints = new Vector3[2];
                    this.textureMatrixPoints[0] = this.Contours[0][0].GetPointMin(AxisType.X);
                    this.textureMatrixPoints[1] = new Vector3(this.Contours[0][0].GetPointMax(AxisType.X));
                    this.textureMatrixPoints[0].y = this.Contours[0][0].GetPointMin(AxisType.Y).y;
                    this.textureMatrixPoints[1].y = this.Contours[0][0].GetPointMin(AxisType.Y).y;
                    foreach (Poly3Ex ex3 in this.Contours)
                    {
                        ex3.Transform(this.transformation.Matrix);
                    }
                    contoursInLocalFrame = false;
                    this.textureMatrixPoints[0].Transform(this.transformation.Matrix);
                    this.textureMatrixPoints[1].Transform(this.transformation.Matrix);
                }
                this.Solids[0].TextureMatrixInverted = Matrix34.FromTwoPointsInvers(this.textureMatrixPoints[0], this.textureMatrixPoints[1]);
            }
            catch (Exception exception)
            {
                // After logging, contours still in the local frame are shifted back and mapped to
                // world space. Any solids built so far stay as they are.
                Logging.Log(this, exception.Message);
                if (contoursInLocalFrame)
                {
                    foreach (Poly3Ex ex4 in this.contours)
                    {
                        ex4.Translate(vector2);
                        ex4.Transform(inverse.Inverse());
                    }
                }
            }
        }

        public virtual BaseSurfaceProperties Props
        {
            get
            {
                // Many methods use this without a null check, so the panel is expected to carry a
                // `BaseSurfaceProperties` block.
                return (BaseSurfaceProperties) (base.objectProps.GetTypedObject(typeof(BaseSurfaceProperties), true) as BaseSurfaceProperties);
            }
        }

        public override bool AllowDrawCustom
        {
            get
            {
                // Custom drawing is never allowed for this element.
                return false;
            }
        }

        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
            this.Props.Material.UpdateVisuMaterials(this.visualizationMaterials);
            // Covers panels whose stream had no `Plane` entry, by taking the plane from the
            // outline.
            if (null == this.surfacePlane)
            {
                this.surfacePlane = this.contours[0][0].GetPolygonPlane();
            }
        }

        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            this.ConstructSolidGeometry();
            this.UpdateVisualizationObject();
        }

        /// <summary>
        /// The version is set before the base writes its own data, so the stored object carries
        /// version 4.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.ObjectVersion = 4;
            base.GetObjectData(info, context);
            info.AddValue("Contours", this.contours);
            info.AddValue("Direction", this.direction);
            info.AddValue("Plane", this.surfacePlane);
            info.AddValue("TexturMatrix", this.textureMatrixPoints);
            info.AddValue("OldTextureMatrix", this.oldTextureMatrix);
            info.AddValue("OldOffset", this.oldOffset);
            info.AddValue("parentElements", this.parentGuids);
        }

        /// <summary>
        /// Rebuilds all holes from scratch. Settings of the current holes are first copied aside,
        /// so `AddSurfaceContour` can reuse them for any hole that comes back from the same GUID.
        /// Both `contours[0]` and `props.Contours` must hold at least the outline entry, or
        /// `RemoveRange` gets a negative count and throws.
        /// </summary>
        public void UpdateOpenings(bool createSurface)
        {
            BaseSurfaceProperties props = this.Props;
            List<SurfaceContour> surfaceContours = new List<SurfaceContour>();
            for (int i = 1; i < props.Contours.Count; i++)
            {
                SurfaceContour item = props.Contours[i];
                surfaceContours.Add(new SurfaceContour(item));
            }
            this.contours[0].Contours.RemoveRange(1, this.contours[0].Contours.Count - 1);
            props.Contours.RemoveRange(1, props.Contours.Count - 1);
            List<BaseWall> list2 = new List<BaseWall>();
            // Parents that are not found are skipped. Each found parent adds its own holes, and
            // parent walls are also collected for the search below.
            foreach (System.Guid guid in this.parentGuids)
            {
                IAECElement element = this.Document.FindBaseObjectByGuid(guid) as IAECElement;
                if (element != null)
                {
                    this.AddOpeningContours(element, createSurface, surfaceContours);
                    if (element is BaseWall)
                    {
                        list2.Add((BaseWall) element);
                    }
                }
            }
            // For each parent wall, every other wall in every building, story and foil is checked.
            // A wall is kept when one of its side faces has the same normal as this panel's plane
            // and the same `D` rounded to 4 decimals. For example, 3.00004 and 3.0 both round to
            // 3.0 and match. The side face polygons are checked first with `false` and then with
            // `true`.
            foreach (BaseWall wall in list2)
            {
                List<BaseWall> list3 = new List<BaseWall>();
                foreach (BBuilding building in AECManager.GetEnvironment(this.Document).Buildings)
                {
                    foreach (BStory story in building.Stories)
                    {
                        foreach (BFoil foil in story.Foils.BaseObjectList)
                        {
                            int num2 = 0;
                            while (num2 < foil.BaseObjectList.Count)
                            {
                                BaseWall wall2 = foil.BaseObjectList[num2] as BaseWall;
                                if ((wall2 != null) && (wall2.ObjectGuid != wall.ObjectGuid))
                                {
                                    try
                                    {
                                        if (wall2.Solids.Count != 0)
                                        {
                                            bool added = false;
                                            Poly3ExList list4 = wall2.GetWallSideFacePolys(0, 0, false);
                                            Plane plane = (list4.Count > 0) ? list4[0].GetPolygonPlane() : null;
                                            Poly3ExList list5 = wall.GetWallSideFacePolys(0, 0, false);
                                            if (list5.Count > 0)
                                            {
                                                list5[0].GetPolygonPlane();
                                            }
                                            if ((plane != null) && plane.Normal.NearEqual(this.surfacePlane.Normal))
                                            {
                                                double num3 = Util.Round(this.surfacePlane.D, 4);
                                                if (num3.Equals(Util.Round(plane.D, 4)))
                                                {
                                                    list3.Add(foil.BaseObjectList[num2] as BaseWall);
                                                    added = true;
                                                }
                                            }
                                            if (!added)
                                            {
                                                list4 = wall2.GetWallSideFacePolys(0, 0, true);
                                                if (list4.Count > 0)
                                                {
                                                    plane = list4[0].GetPolygonPlane();
                                                    if (plane.Normal.NearEqual(this.surfacePlane.Normal))
                                                    {
                                                        double num4 = Util.Round(this.surfacePlane.D, 4);
                                                        if (num4.Equals(Util.Round(plane.D, 4)))
                                                        {
                                                            list3.Add(foil.BaseObjectList[num2] as BaseWall);
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    catch
                                    {
                                    }
                                }
                                num2++;
                            }
                        }
                    }
                }
                // Openings of matching walls are added for each side whose normal matches the
                // panel's. These walls never clip the outline, because `false` is passed.
                foreach (BaseWall adjacentWall in list3)
                {
                    foreach (object side in adjacentWall.WallSides)
                    {
                        Vector3 normal = ((Torvolio.CaltaRa.Elements.Wall.WallSide) side).GetNormal();
                        if ((normal != null) && normal.NearEqual(this.surfacePlane.Normal))
                        {
                            this.AddOpeningContours(adjacentWall, false, surfaceContours);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Adds holes coming from `host` and from the parents to `contours[0]` and, through
        /// `AddSurfaceContour`, a settings entry for each one. It returns early when a parent is
        /// itself a surface area, so in that case the host's own openings are not looked at.
        /// </summary>
        private void AddOpeningContours(IAECElement host, bool createSurface, List<SurfaceContour> previousContours)
        {
            BaseSurfaceProperties props = this.Props;
            foreach (System.Guid guid in this.parentGuids)
            {
                BaseSurfaceArea area = this.Document.FindBaseObjectByGuid(guid) as BaseSurfaceArea;
                // This `if` has no braces and governs only the dormer loop that follows, so dormer
                // holes are gathered only while processing the first parent GUID.
                if (guid == this.parentGuids[0])
                foreach (BaseDormer dormer in this.Document.FindBaseObjectsByType<BaseDormer>(true, global::Torvolio.CyCore.Application.ActiveFoil, true))
                {
                    if (dormer.ParentRoof == host)
                    {
                        foreach (Torvolio.CaltaRa.Elements.Roof.RoofSection section in dormer.ParentRoof.RoofProps.RoofSections)
                        {
                            if (dormer.ParentSection != section)
                            {
                                continue;
                            }
                            foreach (Poly3 poly in section.GetSurfaces())
                            {
                                CyRoofSurface surface = poly as CyRoofSurface;
                                if (surface != null)
                                {
                                    foreach (Poly3 hole in surface.Holes)
                                    {
                                        // Each roof surface hole under the dormer is lifted to the
                                        // dormer's level plus 0.1 before it is added, and it is
                                        // keyed by the dormer's GUID.
                                        Vector3 vector = new Vector3(0.0, 0.0, dormer.GetLevelZ() + 0.1);
                                        Poly3 p = new Poly3(hole);
                                        p.Translate(vector);
                                        this.Contours[0].AddContour(p);
                                        this.AddSurfaceContour(dormer.ObjectGuid, previousContours);
                                    }
                                }
                            }
                        }
                    }
                }
                if (area != null)
                {
                    // A parent surface without holes ends the whole method at once.
                    if (area.Contours[0].ContourCount <= 1)
                    {
                        return;
                    }
                    // Both outlines are compared in local frames. This panel's contours are mapped
                    // into their own frame here and mapped back before returning.
                    Matrix4 inverse = this.Contours[0].GetPolygonPlane().CreateInverseMatrix();
                    this.Contours[0].Transform(inverse);
                    Matrix4 matrix3 = area.Contours[0].GetPolygonPlane().CreateInverseMatrix();
                    for (int i = 1; i < area.Contours[0].Contours.Count; i++)
                    {
                        Poly3 poly2 = new Poly3(area.Contours[0].Contours[i]);
                        poly2.Transform(matrix3);
                        // A hole is taken when any outline vertex lies inside it. When no vertex
                        // is inside, the hole is still taken if any of its own points falls inside
                        // the outline. If neither holds, it lies outside and is not taken.
                        for (int j = 0; j < this.Contours[0][0].PointCount; j++)
                        {
                            bool flag = false;
                            Vector3 vector2 = this.Contours[0][0].Points[j];
                            Vector3 point = new Vector3(vector2.x, vector2.y, 0.0);
                            if (!poly2.IsPointInside(point, true, false))
                            {
                                if (j != (this.Contours[0][0].PointCount - 1))
                                {
                                    continue;
                                }
                                foreach (Vector3 vector4 in poly2.Points)
                                {
                                    if (this.Contours[0][0].IsPointInside(vector4, true, false))
                                    {
                                        this.Contours[0].Contours.Add(poly2);
                                        // The hole keeps the parent's `RefGuid` for that hole, so
                                        // settings saved for it are found again on the next
                                        // rebuild.
                                        this.AddSurfaceContour(area.Props.Contours[i].RefGuid, previousContours);
                                        flag = true;
                                        break;
                                    }
                                }
                                if (flag)
                                {
                                    break;
                                }
                                break;
                            }
                            this.Contours[0].Contours.Add(poly2);
                            this.AddSurfaceContour(area.Props.Contours[i].RefGuid, previousContours);
                            break;
                        }
                    }
                    this.Contours[0].Transform(inverse.Inverse());
                    return;
                }
            }
            if ((host != null) && (host.Children.Count > 0))
            {
                foreach (IAECElement element in host.Children)
                {
                    BaseOpening opening = element as BaseOpening;
                    if (opening != null)
                    {
                        Poly3 opening_poly3 = opening.GetOpeningPoly3(BaseOpening.OpeningContourType.Element);
                        if (opening_poly3 != null)
                        {
                            // The opening polygon is rotated and translated from its own frame to
                            // its place in world space.
                            opening_poly3.Rotate(Vector3.zeroVector, Vector3.unitX, opening.RefNormalRotationXY);
                            opening_poly3.Rotate(Vector3.zeroVector, Vector3.unitZ, opening.RefNormalRotationZ);
                            Vector3 vector5 = (opening.Transformation.ExtractTranslate());
                            opening_poly3.Translate(vector5);
                            Plane plane2 = opening_poly3.GetPolygonPlane();
                            // Only openings lying in a plane parallel to the panel, facing either
                            // way, are considered.
                            if (plane2.Normal.NearEqual(this.surfacePlane.Normal) || plane2.Normal.NearEqual((Vector3)(this.surfacePlane.Normal * -1.0)))
                            {
                                bool allInside = true;
                                bool anyInside = false;
                                for (int k = 0; k < opening_poly3.Points.Count; k++)
                                {
                                    Vector3 vector6 = opening_poly3.Points[k];
                                    if (!this.contours[0][0].IsPointInside(vector6, true, true))
                                    {
                                        allInside = false;
                                        continue;
                                    }
                                    // With `createSurface`, the outline is clipped when the
                                    // opening's first vertex lies inside it. `ClipOuterContour`
                                    // then checks the remaining vertices.
                                    if (createSurface && (k == 0))
                                    {
                                        this.ClipOuterContour(opening_poly3);
                                    }
                                    anyInside = true;
                                }
                                // When no opening vertex is inside, a clip can still be triggered
                                // by the outline's first vertex lying inside the opening.
                                if (!anyInside)
                                {
                                    for (int m = 0; m < this.contours[0][0].Points.Count; m++)
                                    {
                                        Vector3 vector8 = this.contours[0][0].Points[m];
                                        if (opening_poly3.IsPointInside(vector8, true, true) && (createSurface && (m == 0)))
                                        {
                                            this.ClipOuterContour(opening_poly3);
                                        }
                                    }
                                }
                                // An opening that is only partly inside is added as a hole only if
                                // its 2D bounding box, taken in the panel's centred local frame,
                                // overlaps the outline's.
                                if (!allInside)
                                {
                                    Matrix4 matrix4 = this.contours[0].GetPolygonPlane().CreateInverseMatrix();
                                    Poly3 poly4 = new Poly3(this.contours[0][0]);
                                    poly4.Transform(matrix4);
                                    Vector3 vector9 = new Vector3(poly4.GetCenter());
                                    Vector3 vector10 = new Vector3(vector9.x, vector9.y, 0.0);
                                    poly4.Translate((Vector3)(-vector10));
                                    Poly2 poly5 = new Poly2();
                                    foreach (Vector3 vector11 in poly4.Points)
                                    {
                                        poly5.Points.Add(new Vector2(vector11.x, vector11.y, 0));
                                    }
                                    Poly3 poly6 = new Poly3(opening_poly3);
                                    poly6.Transform(matrix4);
                                    poly6.Translate((Vector3)(-vector10));
                                    Poly2 poly7 = new Poly2();
                                    foreach (Vector3 vector12 in poly6.Points)
                                    {
                                        poly7.Points.Add(new Vector2(vector12.x, vector12.y, 0));
                                    }
                                    bool flag3 = poly7.GetBBox().Intersect(poly5.GetBBox());
                                    if (!flag3)
                                    {
                                        flag3 = poly5.GetBBox().Intersect(poly7.GetBBox());
                                    }
                                    if (flag3)
                                    {
                                        this.contours[0].Contours.Add(new Poly3(opening_poly3));
                                        this.AddSurfaceContour(opening.ObjectGuid, previousContours);
                                    }
                                }
                                if (allInside)
                                {
                                    this.contours[0].Contours.Add(new Poly3(opening_poly3));
                                    this.AddSurfaceContour(opening.ObjectGuid, previousContours);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reuses the saved settings entry with the same `RefGuid`, or creates a new inner-contour
        /// entry that is inverted when the panel is. `Find` returns the first match, so several
        /// holes from one host share one saved entry object.
        /// </summary>
        private void AddSurfaceContour(System.Guid hostGuid, List<SurfaceContour> previousContours)
        {
            BaseSurfaceProperties props = this.Props;
            SurfaceContour contour = previousContours.Find(sc => sc.RefGuid == hostGuid);
            if (contour == null)
            {
                contour = new SurfaceContour(hostGuid) {
                    InnerContour = true,
                    Inverted = this.direction == -1
                };
            }
            props.Contours.Add(contour);
        }

        /// <summary>
        /// Vertex 0 is assumed already checked by the caller. If every other vertex of the opening
        /// is inside the outline too, the outline is replaced by the part of the opening that lies
        /// inside it.
        /// </summary>
        private void ClipOuterContour(Poly3 openingPoly)
        {
            for (int j = 1; j < openingPoly.Points.Count; j++)
            {
                if (!this.contours[0][0].IsPointInside(openingPoly.Points[j], true, true))
                {
                    break;
                }
                if (j == (openingPoly.Points.Count - 1))
                {
                    Matrix4 inverse = this.contours[0].GetPolygonPlane().CreateInverseMatrix();
                    Poly2 other = new Poly2();
                    this.contours[0].Transform(inverse);
                    foreach (Vector3 vector in this.contours[0][0].Points)
                    {
                        // Both polygons are rounded to 5 decimals, so vertices that nearly
                        // coincide become equal for the clipper.
                        other.Points.Add(new Vector2(Util.Round(vector.x, 5), Util.Round(vector.y, 5)));
                    }
                    openingPoly.Transform(inverse);
                    Poly2 operation2 = new Poly2();
                    foreach (Vector3 vector2 in openingPoly.Points)
                    {
                        operation2.Points.Add(new Vector2(Util.Round(vector2.x, 5), Util.Round(vector2.y, 5)));
                    }
                    Poly2List list = Poly2Clipper.Clip(Poly2Clipper.OperationType.OperationIntersection, operation2, other);
                    // When the intersection splits into several pieces, pieces whose area rounds
                    // to below 1e-5 are dropped. `k--` makes sure the entry moved into the freed
                    // slot is still checked.
                    if (list.Count > 1)
                    {
                        for (int k = 0; k < list.Count; k++)
                        {
                            if (Math.Abs(Util.Round(list[k].Area, 4)) < 1E-05)
                            {
                                list.RemoveAt(k--);
                            }
                        }
                    }
                    if (list.Count > 1)
                    {
                        for (int i = 0; i < list.Count; i++)
                        {
                            Poly2 other2 = list[i];
                            list = Poly2Clipper.Clip(Poly2Clipper.OperationType.OperationIntersection, other2, list[0]);
                        }
                    }
                    list[0].RemoveDuplicates();
                    list[0].RemoveUnnecessaryPoints();
                    other = list[0];
                    other.RemoveUnnecessaryPoints();
                    other.RemoveDuplicates();
                    // The new outline is built in the local frame at Z 0 and mapped back with the
                    // inverse. The caller's opening polygon is mapped back the same way.
                    this.contours[0][0] = new Poly3();
                    foreach (Vector2 vector3 in other.Points)
                    {
                        this.contours[0][0].Points.Add(new Vector3(vector3.x, vector3.y, 0.0));
                    }
                    this.contours[0].Transform(inverse.Inverse());
                    openingPoly.Transform(inverse.Inverse());
                    return;
                }
            }
        }

        /// <summary>
        /// Swaps the reference from the old parent to the new one. The new GUID is appended at the
        /// end, so it becomes the first parent only if it is the only one.
        /// </summary>
        public void UpdateReferencesAfterCopying(BaseObject oldObj, System.Guid newRef)
        {
            if (this.parentGuids.Contains(oldObj.ObjectGuid))
            {
                this.parentGuids.Remove(oldObj.ObjectGuid);
            }
            base.RemoveReferenceTo(oldObj, false);
            IBaseObject obj2 = this.Document.FindBaseObjectByGuid(newRef);
            this.parentGuids.Add(newRef);
            base.AddReferenceTo((BaseObject) obj2);
        }

        public Poly3ExList Contours
        {
            get
            {
                return this.contours;
            }
        }

        public int Direction
        {
            get
            {
                return this.direction;
            }
        }

        public Plane Plane
        {
            get
            {
                return this.surfacePlane;
            }
            set
            {
                this.surfacePlane = value;
            }
        }

        public bool IsModifiableBy(ReshapeModifications modification)
        {
            return true;
        }

        public bool AlwaysReshape3D
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Reshaping works on the outline polygon itself, not on a copy.
        /// </summary>
        public IGeo3D GeometricData
        {
            get
            {
                return this.contours[0][0];
            }
        }

        public Plane ReshapePlane
        {
            get
            {
                return this.contours[0][0].GetPolygonPlane();
            }
        }

        public bool IsReshapeableNumeric
        {
            get
            {
                return true;
            }
        }

        public AllowedReshapeViews AllowedViews
        {
            get
            {
                return AllowedReshapeViews.Plane | AllowedReshapeViews.Space;
            }
            // Assigned values are ignored, and the getter always allows plane and space views.
            set
            {
            }
        }

        public bool ResizeAtOnce
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// The new geometry replaces the outline. Holes are rebuilt before the solid, because
        /// `ConstructSolidGeometry` reads the hole list. A result that is not a `Poly3` becomes
        /// null here.
        /// </summary>
        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
        {
            base.Reshape(reshapeData, createUndoEntry);
            this.contours[0][0] = reshapeData.newGeo as Poly3;
            this.UpdateOpenings(false);
            this.ConstructSolidGeometry();
        }

        /// <summary>
        /// Adds one offset per outline vertex, from the vertex to the centre. For a 2×2 square at
        /// the origin with centre (1,1), the corner (0,0) gives (1,1) and the corner (2,0) gives
        /// (-1,1).
        /// </summary>
        public override bool AddToggleOffsets(Vector3List toggleOffsets, Torvolio.CyCore.Modifications modification)
        {
            Vector3 center = this.contours[0][0].GetCenter();
            foreach (Vector3 vector2 in this.contours[0][0].Points)
            {
                toggleOffsets.Add(center - vector2);
            }
            return true;
        }

        public override ToolConstraint GetMutationConstraint(Tool tool, Torvolio.CyCore.Modifications modification)
        {
            // Moving, rotating and resizing are held to the outline's plane whenever a contour
            // list exists. Other cases fall back to the base constraint.
            if (FlagSet.AnyFlagsSet(modification, Torvolio.CyCore.Modifications.Move | Torvolio.CyCore.Modifications.Rotate | Torvolio.CyCore.Modifications.Resize) && (this.contours.Count > 0))
            {
                return new ToolConstraintSurface(this.contours[0].GetPolygonPlane());
            }
            return base.GetMutationConstraint(tool, modification);
        }

        public virtual bool AddCustomTasks(CustomTaskList customTasks)
        {
            if (customTasks == null)
            {
                throw new BaseArgumentNullException("customTasks");
            }
            // The menu task runs `OnUpdateOpenings`, which rebuilds the holes and, when needed,
            // the solid.
            customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuUpdateOpenings"), new EventHandler(this.OnUpdateOpenings), Shortcut.None));
            return true;
        }

        /// <summary>
        /// Rebuilds the holes with view updates switched off and the panel taken out of the views,
        /// then puts it back. The views are switched on again only if this call switched them off.
        /// The solid is rebuilt when some contour list has holes or the number of contours changed.
        /// Group members are skipped.
        /// </summary>
        private void OnUpdateOpenings(object sender, EventArgs e)
        {
            if (!base.IsGroupObject)
            {
                bool flag = this.objectDocument.DisableAllViewMans(ViewManEnableToggleFlags.NonSnapInformationViewMans);
                try
                {
                    this.objectDocument.ViewManRemove(this, false);
                    int oldContourCount = this.Contours[0].ContourCount;
                    this.UpdateOpenings(false);
                    bool flag2 = this.Contours[0].ContourCount != oldContourCount;
                    foreach (Poly3Ex ex in this.Contours)
                    {
                        if (ex.ContourCount > 1)
                        {
                            flag2 = true;
                            break;
                        }
                    }
                    if (flag2)
                    {
                        this.ConstructSolidGeometry();
                    }
                    this.objectDocument.ViewManInsert(this, false);
                }
                finally
                {
                    if (flag)
                    {
                        this.objectDocument.EnableAllViewMans(true);
                    }
                }
            }
        }

        /// <summary>
        /// Moves each edge sideways by a border width chosen from the edge's direction. An edge
        /// that rises more than it runs sideways gets the left border. One running more right than
        /// up or down gets the upper border. One that falls more than it runs sideways gets the
        /// right border. All others get the lower border. For example, (0,0)→(0,3) takes the left
        /// border, (0,0)→(4,1) the upper, and (0,0)→(1,-3) the right. `Inverted` swaps left with
        /// right and upper with lower, and holes use negated widths.
        /// </summary>
        private static void OffsetContourEdges(Poly2 poly, SurfaceContour contour)
        {
            // Polygons with no edges, or with an area below 1e-5, are left unchanged.
            if ((poly.EdgeCount >= 1) && (poly.Area >= 1E-05))
            {
                Line2 line = new Line2();
                double[] distances = new double[poly.EdgeCount];
                for (int i = 0; i < poly.EdgeCount; i++)
                {
                    poly.GetEdge(i, line);
                    double num2 = line.p2.x - line.p1.x;
                    double num3 = line.p2.y - line.p1.y;
                    // Exact 45° edges fit none of the strict tests above them. For example,
                    // (0,0)→(1,1) falls through every branch to the lower border.
                    if (((num2 < 0.0) && (num3 > 0.0) && (num3 > Util.Abs(num2))) || ((num2 >= 0.0) && (num3 > 0.0) && (num3 > num2)))
                    {
                        if (!contour.Inverted)
                        {
                            distances[i] = contour.InnerContour ? -contour.LeftBorder : contour.LeftBorder;
                        }
                        else
                        {
                            distances[i] = contour.InnerContour ? -contour.RightBorder : contour.RightBorder;
                        }
                    }
                    else if (((num2 > 0.0) && (num3 > 0.0) && (num2 > num3)) || ((num2 > 0.0) && (num3 <= 0.0) && (num2 > Util.Abs(num3))))
                    {
                        if (!contour.Inverted)
                        {
                            distances[i] = contour.InnerContour ? -contour.UpperBorder : contour.UpperBorder;
                        }
                        else
                        {
                            distances[i] = contour.InnerContour ? -contour.LowerBorder : contour.LowerBorder;
                        }
                    }
                    else if (((num2 > 0.0) && (num3 < 0.0)) && (num2 < Util.Abs(num3)) || (num2 <= 0.0) && (num3 < 0.0) && (Util.Abs(num2) < Util.Abs(num3)))
                    {
                        if (!contour.Inverted)
                        {
                            distances[i] = contour.InnerContour ? -contour.RightBorder : contour.RightBorder;
                        }
                        else
                        {
                            distances[i] = contour.InnerContour ? -contour.LeftBorder : contour.LeftBorder;
                        }
                    }
                    else if (!contour.Inverted)
                    {
                        distances[i] = contour.InnerContour ? -contour.LowerBorder : contour.LowerBorder;
                    }
                    else
                    {
                        distances[i] = contour.InnerContour ? -contour.UpperBorder : contour.UpperBorder;
                    }
                }
                poly.MoveEdgesParallelEx(distances);
            }
        }

        public bool CheckValid(ISnapable otherSnabObject)
        {
            return true;
        }

        public SnapOptions SnapOptions
        {
            get
            {
                return SnapOptions.Geo;
            }
        }

        public Vector3List RestrictedDirs
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// Snap geometry is given only in 2D views. There it is the panel's 2D polygon, and every
        /// other view gets null.
        /// </summary>
        public IGeo3D GetSnapGeo(ViewMan viewMan = null)
        {
            if (!(viewMan is ViewMan2D))
            {
                return null;
            }
            return new Poly3(this.GetPoly2D((ViewMan2D) viewMan));
        }

        public List<Type> IncludeSnapTypes
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// Each contour is moved by the inverse of the saved group transformation and then by the
        /// group's current matrix, so it ends up shifted by the difference between the two.
        /// </summary>
        public override void FinalizeGroupDissolving(bool move)
        {
            foreach (Poly3Ex ex in this.Contours)
            {
                ex.Transform(this.parentGroup.SavedGroup.Transformation.Inverse());
                ex.Transform(this.parentGroup.Transformation.Matrix);
            }
            base.FinalizeGroupDissolving(move);
        }
    }
}
