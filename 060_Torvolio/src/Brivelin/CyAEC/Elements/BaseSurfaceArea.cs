/*
 * Models a planar surface element as an outer polygon plus inner opening polygons, and turns them
 * into a solid slab of the configured thickness. The constructor stores the contours, parent guids
 * and plane, derives the drawing direction and seeds the property contour list. UpdateOpenings
 * rebuilds the inner polygons from parent openings, holes of a parent surface and coplanar walls.
 * ConstructSolidGeometry moves the contours into a local xy-frame, offsets edges by the configured
 * borders, sweeps the outer polygon, subtracts the inner ones and transforms everything back. The
 * solid reads polygon i of _contours[0] together with Props.Contours[i], so UpdateOpenings must
 * run before ConstructSolidGeometry whenever openings change.
 */
namespace Brivelin.CyAEC.Elements
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using System.Windows.Forms;

    using Brivelin.CyAEC.Elements.Wall;
    using Brivelin.CyAEC.Elements.Surfaces;
    using Brivelin.CyAEC.Materials;
    using Brivelin.CyAEC.Model;
    using Brivelin.CyCore;
    using Brivelin.CyCore.Collections;
    using Brivelin.CyCore.Tools;
    using Brivelin.CyCore.V2D;
    using Brivelin.CyGUI.Base;
    using Brivelin.CyMath;
    using Brivelin.CyMath.Collections;
    using Brivelin.CyMath.Geo2D;
    using Brivelin.CyMath.Geo3D;
    using Brivelin.CySolid;
    using Brivelin.PrilaZo;
    using Brivelin.PrilaZo.Attributes;
    using Brivelin.CyVisu.Public;

    /// <summary>
    /// The class version 4 here and InternalClassVersion, which GetObjectData writes as
    /// ObjectVersion, are meant to stay equal.
    /// </summary>
    [Serializable]
    [ClassVersion(4)]
    public class BaseSurfaceArea : AECElement, Brivelin.CyCore.IReshapeable, ICustomTaskProvider, ISnapable
    {
        /// <summary>
        /// Aktuelle Klassenversion
        /// </summary>
        private const int InternalClassVersion = 4;

        /// <summary>
        /// Only element 0 is used for geometry: [0][0] is the outer polygon and [0][i] for i &gt; 0
        /// are inner openings, each paired with Props.Contours[i]. The constructor replaces this
        /// instance with the caller's list reference.
        /// </summary>
        private readonly Poly3ExList _contours = new Poly3ExList();

        /// <summary>
        /// Maximal zulässige Abweichung,
        /// um Achsen als parallel zu betrachten
        /// </summary>
        private readonly double _maxParDst;

        /// <summary>
        /// Elementgebundenes Koordinatensystem
        /// </summary>
        private Plane _plane;

        /// <summary>
        /// Parent IAECElement
        /// </summary>
        protected readonly List<Guid> parentGuids = new List<Guid>();

        /// <summary>
        /// Two points along the lowest edge of the outer polygon, from which ConstructSolidGeometry
        /// builds the solid's inverted texture matrix; created there when null.
        /// </summary>
        private Vector3[] _texturMatrix;

        /// <summary>
        /// Richtung in der die Scheibe gezeichnet wird
        /// </summary>
        private int _direction = 1;

        /// <summary>
        /// Old Serialization
        /// </summary>
        private bool _oldTextureMatrix;
        /// <summary>
        /// The Props.Offset value already applied to the contours; UpdateOffset shifts only by the
        /// difference to the current offset.
        /// </summary>
        private double _oldOffset;

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseSurfaceArea"/> class.
        /// </summary>
        public BaseSurfaceArea()
            : base((Document)null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseSurfaceArea"/> class.
        /// </summary>
        /// <param name="doc"> The doc. </param>
        /// <param name="contours">
        /// Die Geometrie der Flächenelements
        /// </param>
        /// <param name="propsList">
        /// Die Eigenschaften
        /// </param>
        /// <param name="parentGuids">The parent guids.</param>
        public BaseSurfaceArea(
            Document doc,
            Poly3ExList contours,
            BasePropertiesCollList propsList,
            List<Guid> parentGuids,
            Plane plane)
            : base(doc)
        {
            // The caller's list objects are stored by reference, not copied.
            this._contours = contours;
            this.parentGuids = parentGuids;

            // Each parent guid that resolves to a BaseObject in the document gets a reference from
            // this element; unresolved guids are skipped.
            if (parentGuids.Count > 0 && doc != null)
            {
                foreach (Guid guid in parentGuids)
                {
                    var referencedObject = doc.FindBaseObjectByGuid(guid) as BaseObject;
                    if (referencedObject != null)
                    {
                        this.AddReferenceTo(referencedObject);
                    }
                }
            }

            this._plane = plane;
            // A polygon whose plane normal nearly equals +Z keeps direction 1; any other
            // orientation is judged by comparing its lowest local y with the height of the lowest
            // parent foil.
            if (contours[0][0].GetPolygonPlane().Normal.NearEqual(Vector3.unitZ))
            {
                this._direction = 1;
            }
            else
            {
                // The outer polygon is moved into its own plane's local frame, so its local y
                // measures height along the surface.
                var poly3 = new Poly3(contours[0][0]);
                poly3.Transform(contours[0].GetPolygonPlane().CreateInverseMatrix());

                if (parentGuids.Count > 0 && doc != null)
                {
                    var parentObject = doc.FindBaseObjectByGuid(parentGuids[0]) as BaseObject;
                    // Without a resolvable first parent, the active foil's working plane height is
                    // used instead.
                    double parentSurfaceHeightZ = parentObject != null ? parentObject.Foil.WorkingPlane.PlanePoint.z : CyCore.Application.ActiveFoil.WorkingPlane.PlanePoint.z;
                    if (parentObject != null)
                    {
                        // The other parents are only scanned when the first one resolved; the
                        // lowest working plane z among them wins.
                        for (int i = 1; i < parentGuids.Count; i++)
                        {
                            var otherParent = doc.FindBaseObjectByGuid(parentGuids[i]) as BaseObject;
                            if (otherParent != null && otherParent.Foil.WorkingPlane.PlanePoint.z < parentSurfaceHeightZ)
                            {
                                parentSurfaceHeightZ = otherParent.Foil.WorkingPlane.PlanePoint.z;
                            }
                        }
                    }

                    // Both sides are rounded to 4 decimals, so tiny differences do not flip the
                    // direction: a local minimum y of 2.99996 rounds to 3.0, which is not below a
                    // parent height of 3.0, so direction stays 1, while 2.9 would set -1.
                    if (Util.Round(poly3.GetPointMin(Util.AxisType.Y).y, 4) < Util.Round(parentSurfaceHeightZ, 4))
                    {
                        this._direction = -1;
                    }
                }
            }
            // A clone of each non-null entry is added rather than the entry itself, so later
            // dialog edits on this element act on its own property objects.
            foreach (BaseProperties prop in propsList)
            {
                if (prop != null)
                {
                    this.objectProps.Add(
                        (BaseProperties)((CyDialogData)prop).Clone());
                }
            }

            // Entry 0 of Props.Contours describes the outer polygon; it refers to the first parent
            // guid, or Guid.Empty without parents, and is inverted when direction is -1.
            BaseSurfaceProperties props = this.Props;
            if (props != null)
            {
                var contour = new SurfaceContour(parentGuids.Count > 0 ? parentGuids[0] : new Guid())
                {
                    Inverted = this._direction == -1
                };

                props.Contours.Add(contour);
            }
        }

        /// <summary>
        /// Copy Konstruktor für DocUndoActions
        /// </summary>
        /// <param name="source"></param>
        public BaseSurfaceArea(BaseSurfaceArea source)
            : base(source)
        {
            // Visualization materials are rebuilt for the copy and registered in its own
            // visualizationMaterials list after the property values are copied.
            this.ClearVisualizationMaterials();
            this.Properties.CopyValuesFrom(source.Properties);
            this.Props.Materials.CloneOrInstantiateVisuMaterials();
            this.Props.Materials.UpdateVisuMaterials(this.visualizationMaterials);

            // A fresh list with a new Poly3Ex built from each source contour, so later transforms
            // on this element act on its own list.
            this._contours = new Poly3ExList();
            foreach (Poly3Ex poly in source._contours)
            {
                this._contours.Add(new Poly3Ex(poly));
            }
            this._direction = source._direction;
            this._maxParDst = source._maxParDst;
            this._plane = new Plane(source._plane);
            // Guids are appended to this instance's own list, not shared with the source.
            this.parentGuids.AddRange(source.parentGuids);
            this._oldOffset = source._oldOffset;
            this._oldTextureMatrix = source._oldTextureMatrix;
            // The array is cloned, so reassigning entries here does not change the source's array;
            // null stays null.
            this._texturMatrix = source._texturMatrix != null ? (Vector3[])source._texturMatrix.Clone() : null;
        }

        /// <summary>
        /// Serializationskonstruktor
        /// </summary>
        public BaseSurfaceArea(
            SerializationInfo info,
            StreamingContext context)
            : base(info, context)
        {
            // Defaults to true, so streams without an "OldTextureMatrix" entry take the old
            // texture path in ConstructSolidGeometry.
            this._oldTextureMatrix = true;
            SerializationInfoEnumerator infoEnumerator = info.GetEnumerator();
            // Entries are matched by name, so missing entries keep their field defaults and
            // unknown names are ignored; the names must match those written in GetObjectData.
            while (infoEnumerator.MoveNext())
            {
                switch (infoEnumerator.Name)
                {
                    case "Direction":
                        this._direction = (int)infoEnumerator.Value;
                        break;
                    case "Plane":
                        this._plane = (Plane)infoEnumerator.Value;
                        break;
                    case "Contours":
                        this._contours = (Poly3ExList)infoEnumerator.Value;
                        break;
                    case "TexturMatrix":
                        this._texturMatrix = (Vector3[])infoEnumerator.Value;
                        break;
                    case "OldTextureMatrix":
                        this._oldTextureMatrix = (bool)infoEnumerator.Value;
                        break;
                    case "OldOffset":
                        this._oldOffset = (double)infoEnumerator.Value;
                        break;
                    case "parentElements":
                        this.parentGuids = (List<Guid>)infoEnumerator.Value;
                        break;
                }
            }

            // Re-applies any difference between the loaded Props.Offset and the stored _oldOffset
            // to the loaded contours.
            this.UpdateOffset();
        }

        #region Overrides of BaseObject
        /// <summary>
        /// Checks if the given modification can be applied to this element
        /// </summary>
        /// <param name="modification"></param>
        /// <returns></returns>
        public override bool IsMutableBy(Modifications modification)
        {
            // Every modification is accepted.
            return true;
        }

        /// <summary>
        /// Zeichengrundklasse
        /// </summary>
        /// <param name="viewMan">
        /// Aufrufender ViewManager
        /// </param>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // The translation part of the transformation, which ConstructSolidGeometry sets to the
            // outer polygon's centre.
            Vector3 position = this.transformation.ExtractTranslate();

            // Top views and front-view maps get a position marker plus the solid outline and clear
            // FacesPolys first; section views get only the solid outline; other 2D views get
            // nothing.
            if (viewMan is ViewManTopView || ((ViewMan)viewMan).ViewMap is FrontViewMap2D)
            {
                this.FacesPolys.Clear();
                viewMan.InsertPoint(this, position, MarkerProperties.Default, V2DObjectBehaviorFlags.None);
                this.InsertSolid2DRep(viewMan, this.Props.LineProps, this.Props.Material.FillStyle);
            }
            else if (viewMan is ViewManSection)
            {
                this.InsertSolid2DRep(viewMan, this.Props.LineProps, this.Props.Material.FillStyle);
            }
        }

        /// <summary>
        /// 3D-Darstellung der BaseSurfaceArea
        /// </summary>
        /// <param name="viewMan">der 3D-Viewmanager</param>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            // A null view manager skips the base insertion entirely.
            if (viewMan == null)
            {
                return;
            }

            base.Insert3DRep(viewMan);
        }

        protected override void OnApplyingData(ApplyingDataCancelEventArgs cancelEventArgs)
        {
            base.OnApplyingData(cancelEventArgs);
        }

        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            // The offset is applied before EndApplyingData so the rebuilt solid already uses the
            // shifted contours.
            this.UpdateOffset();
            this.EndApplyingData(eventArgs);
        }

        private void UpdateOffset()
        {
            // Example: Props.Offset 0.2 and _oldOffset 0.05 give a shift of 0.15; differences
            // below 1e-5 leave the contours untouched.
            double offset = this.Props.Offset - this._oldOffset;
            if (Util.Abs(offset) < 1e-05)
            {
                return;
            }

            // The inverse plane matrix of the outer contour maps it into a frame where local z is
            // the plane normal, so the z translation moves every contour along the normal before
            // the inverse matrix returns them to world space.
            Matrix4 transform = this._contours[0].GetPolygonPlane().CreateInverseMatrix();

            foreach (Poly3Ex contour in this._contours)
            {
                contour.Transform(transform);
            }

            this._contours.Translate(new Vector3(0, 0, offset));

            foreach (Poly3Ex contour in this._contours)
            {
                contour.Transform(transform.Inverse());
            }

            // Storing the applied value keeps a second call with the same Props.Offset from
            // shifting the contours again.
            this._oldOffset = this.Props.Offset;
        }

        private void EndApplyingData(AppliedDataEventArgs appliedDataEventArgs)
        {
            // Bevor die Dialogdaten übernommen werden, sind sie noch nicht vorhanden
            // Vorher ist Insert3DRep immer mit den neuen Daten, also muß das Element
            // aus dem 3DViewMan und den Splitscreens entfernt werden
            this.Document.ViewManRemove(this, true);

            // The base handling runs only after the element was removed from the view managers, as
            // the comment above requires.
            base.OnAppliedData(appliedDataEventArgs);

            // Inner contours and Props.Contours are rebuilt first, because the solid construction
            // below reads both lists by index.
            this.UpdateOpenings(false);

            // Every material in the list and the main material push their visualization data into
            // visualizationMaterials.
            foreach (IAECMaterial material in this.Props.Materials)
            {
                material.UpdateVisuMaterials(this.visualizationMaterials);
            }

            this.Props.Material.UpdateVisuMaterials(this.visualizationMaterials);

            // Without event data, or on DialogOK, geometry and visualization are rebuilt;
            // VisualProperty only refreshes the visualization; any other reason rebuilds nothing.
            if (appliedDataEventArgs == null || appliedDataEventArgs.EventArgs == null)
            {
                this.ConstructSolidGeometry();
                this.visualizationObject = this.CreateVisualizationObject();
            }
            else
            {
                switch (appliedDataEventArgs.EventArgs.Reason)
                {
                    case DialogChangeReason.DialogOK:
                        this.ConstructSolidGeometry();
                        this.visualizationObject = this.CreateVisualizationObject();
                        break;
                    case DialogChangeReason.VisualProperty:
                        this.UpdateVisualizationObject();
                        break;
                }
            }

            // Adden des Elementes nur, wenn es im aktuellen TreeNode ist, bei 
            // Grundangaben ändern gibt es das Element im Baum nicht.
            if (this.Document.FindBaseObjectByGuid(this.ObjectGuid) != null)
            {
                this.Document.ViewManInsert(this, true);
            }
        }

        /// <summary>
        /// Bewegen des Elementes
        /// </summary>
        /// <param name="translation">
        /// Der Verschiebungsvektor
        /// </param>
        /// <param name="createUndoEntry">
        /// true=wenn UndoAction erstellt werden soll
        /// </param>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            // The contours are kept apart from the base object's data and are translated here by
            // the same vector.
            base.Move(translation, createUndoEntry);

            foreach (Poly3Ex poly in this._contours)
            {
                poly.Translate(translation);
            }

            // Openings are recomputed because the position relative to parent walls and openings
            // changed.
            this.UpdateOpenings_EventHandler(null, null);
        }
        #endregion

        /// <summary>
        /// Drehung des Elementes
        /// </summary>
        /// <param name="center">center</param>
        /// <param name="axis">rotationsachse (Achsenanzeiger-Grundformat)</param>
        /// <param name="angle">rotationswinkel ° [°]</param>
        /// <param name="createUndoEntry">true=wenn UndoAction erstellt werden soll</param>
        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            base.Rotate(center, axis, angle, createUndoEntry);

            // Every contour is rotated about the same centre and axis as the base object.
            foreach (Poly3Ex poly in this._contours)
            {
                poly.Rotate(center, axis, angle);
            }

            // The stored plane is derived anew from the rotated outer contour so plane comparisons
            // in UpdateOpenings match the new orientation.
            this._plane = this._contours[0].GetPolygonPlane();
            // Openings are recomputed after the rotation, as after a move.
            this.UpdateOpenings_EventHandler(null, null);
        }

        /// <summary>
        /// Returns the type name
        /// </summary>
        /// <param name="nameCase">Singular, plural or genitive case</param>
        /// <returns></returns>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            // Any case other than Plural or Genitive returns the singular string.
            switch (nameCase)
            {
                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strBaseSurfacePlural");

                case TypeNameCase.Genitive:
                    return ResourceHelper.GetString("strBaseSurfaceGenitive");

                default:
                    return ResourceHelper.GetString("strBaseSurfaceSingular");
            }
        }

        /// <summary>
        /// Change Grand Story Behaviour
        /// </summary>
        /// <param name="story"></param>
        public override void AfterNewStoryInserted(BStory story)
        {
            base.AfterNewStoryInserted(story);
            // A new story can change which walls and openings exist, so openings are recomputed.
            this.UpdateOpenings_EventHandler(null, null);
        }

        public override object CloneUndo()
        {
            // The undo copy keeps the guid the copy constructor produces; Clone below replaces it
            // with a new one.
            return new BaseSurfaceArea(this);
        }

        public override object Clone()
        {
            return new BaseSurfaceArea(this)
            {
                objectGuid = Guid.NewGuid()
            };
        }

        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            // Without a page dialog no pages are created and null is returned.
            if (args.PageDialog == null)
            {
                return null;
            }

            args.PageDialog.Text = ResourceHelper.GetString("strBaseSurfaceTitle");
            IList pages = this.AddDialogPages(args);
            // Both the changing and the changed data events are enabled for this dialog.
            args.PageDialog.DataEventHandling = PageEventHandlingType.OnDataChanging | PageEventHandlingType.OnDataChanged;

            return pages;
        }

        public override ISceneNode GetVisualizationObject()
        {
            // The null check is taken before the base call so that, when no visualization existed,
            // it is updated after the base returns a node.
            bool doUpdate = this.visualizationObject == null;

            ISceneNode node = base.GetVisualizationObject();

            // Falls die visualisierungsdaten kaputt sind:
            // visualisierung erneut erstellen.
            // (passiert z.B. beim löschen eines Stockwerkes)
            if (doUpdate)
            {
                this.UpdateVisualizationObject();
            }

            return node;
        }

        /// <summary>
        /// Solid-Geometrie anlegen
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            // Old solids are cleared and an existing visualization is disposed before new geometry
            // is built.
            this.ClearSolidGeometry();
            if (this.visualizationObject != null)
            {
                this.DisposeVisualizationObject(false);
            }

            // Every polygon of the first contour set is marked closed before sweeping.
            foreach (Poly3 contour in this._contours[0].Contours)
            {
                contour.Closed = true;
            }

            // Transformationsmatrix, um Geometrie in xy-Ebene zu drehen
            Matrix4 inverseMatrix;
            // Maps the outer contour's plane onto the xy-plane; its inverse later maps the results
            // back.
            inverseMatrix = this._contours[0].GetPolygonPlane().CreateInverseMatrix();

            // Reference Point
            Poly3 transformedOuterPoly = new Poly3(this._contours[0][0]);
            transformedOuterPoly.Transform(inverseMatrix);

            Vector3 refPoint = new Vector3(transformedOuterPoly.GetCenter());
            // Only x and y of the centre are used, so the local z (the plane offset) stays in the
            // contours.
            var refVector = new Vector3(refPoint.x, refPoint.y, 0);
            bool isUnderZZero = false;
            bool contoursInLocalFrame = true;
            // Every contour set is moved into the local frame and centred at the origin. Example:
            // a local centre (4, 2, 0.5) gives refVector (4, 2, 0), and a point (5, 3, 0.5)
            // becomes (1, 1, 0.5).
            for (int i = 0; i < this._contours.Count; i++)
            {
                this._contours[i].Transform(inverseMatrix);
                // Umwandeln des Polygones in Ursprung
                this._contours[i].Translate(new Vector3(-refVector.x, -refVector.y, 0));

                if (transformedOuterPoly.GetPointMin(Util.AxisType.Y).y < -1e-05)
                {
                    isUnderZZero = true;
                }
            }

            try
            {
                BaseSurfaceProperties props = this.Props;

                // Iterate over all surface contours
                for (int contourIndex = 0; contourIndex < this._contours[0].Contours.Count; contourIndex++)
                {
                    var solid = new Solid();
                    var poly2 = new Poly2();

                    // The contours are local here, so dropping z leaves the in-plane shape.
                    foreach (Vector3 point in this._contours[0][contourIndex].Points)
                    {
                        poly2.Points.Add(new Vector2(point.x, point.y));
                    }

                    // The winding is set for the border offset and restored from the stored
                    // polygon just below.
                    poly2.Winding = Util.WindingRule.NonZeroOrNotSet;

                    poly2.Closed = true;

                    // Compute border arrays
                    if (props.Contours != null && props.Contours.Count > 0)
                    {
                        CreateBorders(poly2, props.Contours[contourIndex]);
                    }

                    poly2.Winding = this._contours[0][contourIndex].Winding;
                    Poly3 poly3 = new Poly3(poly2);

                    // Sweep solid
                    if (contourIndex == 0)
                    {
                        isUnderZZero = false;
                        // Create Plane to get the normal; the normal of the lower side must be used, because it does not always match with poly3.GetPolygonPlane().Normal
                        Plane plane = new Plane(poly3);

                        if (isUnderZZero)
                        {
                            poly3.Revert();
                        }

                        // The outer polygon is swept along its plane normal by the thickness; all
                        // three material slots take the first material's visualization index.
                        solid.Sweep(poly3, new Vector3(plane.Normal * (isUnderZZero ? props.Thickness : props.Thickness)), props.Materials[0].VisuMaterialIndex, props.Materials[0].VisuMaterialIndex, props.Materials[0].VisuMaterialIndex);
                        solid.MaterialInfo = this.Props.Material;
                        this.Solids.Add(solid);
                    }
                    else
                    {
                        // An inner polygon is cut when there is no property contour list or its
                        // entry has Create set.
                        if ((props.Contours == null) || props.Contours[contourIndex].Create)
                        {
                            poly3.Winding = Util.WindingRule.NonZero;
                            // The cutter is swept by thickness + 1 and shifted down 0.5, so it
                            // reaches 0.5 past both faces of a slab from 0 to the thickness and
                            // the difference meets no coincident faces. Example: thickness 0.24
                            // gives a cutter from -0.5 to 0.74.
                            solid.Sweep(poly3, new Vector3(0, 0, (isUnderZZero ? -(props.Thickness + 1) : (props.Thickness + 1))), props.Materials[0].VisuMaterialIndex, props.Materials[0].VisuMaterialIndex, props.Materials[0].VisuMaterialIndex);
                            solid.Translate(0, 0, -0.5);
                            this.Solids[0].Difference(solid);
                        }
                    }
                }

                // The transformation is rebuilt as the move back by refVector followed by the
                // inverse plane matrix, undoing the local mapping; the same matrix later moves
                // contours and texture points.
                this.transformation.Reset();
                this.transformation.Move(refVector);
                this.transformation.Transform(inverseMatrix.Inverse());

                this.Solids[0].Transform(this.transformation.Matrix);

                // Taken while contours are still local, so the box width and depth are in-plane
                // sizes; the depth is stored as Height.
                BBox3 bBox = this._contours[0][0].GetBBox();
                props.Width = bBox.Width;
                props.Height = bBox.Depth;

                if (this._texturMatrix == null)
                {
                    this._texturMatrix = new Vector3[2];
                }

                // Old files take the texture points after the contours are back in world space:
                // the minimum- and maximum-X vertices of the outer polygon, both set to the lowest
                // z of that polygon.
                if (this._oldTextureMatrix)
                {
                    foreach (Poly3Ex poly in this.Contours)
                    {
                        poly.Transform(this.transformation.Matrix);
                    }

                    // From here the contours are in world space, so the catch block must not
                    // transform them again.
                    contoursInLocalFrame = false;

                    this._texturMatrix[0] = this.Contours[0][0].GetPointMin(Util.AxisType.X);
                    this._texturMatrix[0].z = this.Contours[0][0].GetPointMin(Util.AxisType.Z).z;
                    this._texturMatrix[1] = new Vector3(this.Contours[0][0].GetPointMax(Util.AxisType.X));
                    this._texturMatrix[1].z = this.Contours[0][0].GetPointMin(Util.AxisType.Z).z;
                }
                else
                {
                    // New files take the texture points in the local frame, at the lowest local y,
                    // and then move them to world space together with the contours.
                    this._texturMatrix = new Vector3[2];
                    this._texturMatrix[0] = this.Contours[0][0].GetPointMin(Util.AxisType.X);
                    this._texturMatrix[1] = new Vector3(this.Contours[0][0].GetPointMax(Util.AxisType.X));
                    this._texturMatrix[0].y = this.Contours[0][0].GetPointMin(Util.AxisType.Y).y;
                    this._texturMatrix[1].y = this.Contours[0][0].GetPointMin(Util.AxisType.Y).y;
                    foreach (Poly3Ex poly in this.Contours)
                    {
                        poly.Transform(this.transformation.Matrix);
                    }

                    contoursInLocalFrame = false;

                    this._texturMatrix[0].Transform(this.transformation.Matrix);
                    this._texturMatrix[1].Transform(this.transformation.Matrix);
                }

                // The two texture points define the solid's inverted texture matrix.
                this.Solids[0].TextureMatrixInverted = Matrix34.FromTwoPointsInvers(this._texturMatrix[0], this._texturMatrix[1]);
            }
            catch (Exception exception)
            {
                // On failure the message is logged, and contours still in the local frame are
                // moved back: first by refVector, then by the inverse plane matrix, reversing the
                // forward order.
                Logging.Log(this, exception.Message);
                if (contoursInLocalFrame)
                {
                    foreach (Poly3Ex contour in this._contours)
                    {
                        contour.Translate(refVector);
                        contour.Transform(inverseMatrix.Inverse());
                    }
                }
            }
        }

        /// <summary>
        /// Property-Objekt vom Typ BaseSurfaceAreaProp
        /// </summary>
        public virtual BaseSurfaceProperties Props
        {
            get
            {
                // Looks up the BaseSurfaceProperties entry among objectProps; the cast gives null
                // if another type is returned.
                return this.objectProps.GetTypedObject(typeof(BaseSurfaceProperties), true) as BaseSurfaceProperties;
            }
        }

        #region Implementation of IBaseObject
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();

            // Visualization materials are re-registered after references are restored.
            this.Props.Material.UpdateVisuMaterials(this.visualizationMaterials);

            // When no plane was loaded, it is derived from the outer polygon.
            if (this._plane == null)
            {
                this._plane = this._contours[0][0].GetPolygonPlane();
            }
        }

        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            // Geometry is rebuilt first so the visualization update uses the new solids.
            this.ConstructSolidGeometry();

            this.UpdateVisualizationObject();
        }

        #endregion

        #region Implementation of ISerializable
        /// <summary>
        /// Serialisiert die Daten des Elementes
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The version must be set before the base writes the object's data.
            this.ObjectVersion = InternalClassVersion;
            base.GetObjectData(info, context);

            // The key names must match the cases read in the serialization constructor.
            info.AddValue("Contours", this._contours);
            info.AddValue("Direction", this._direction);
            info.AddValue("Plane", this._plane);
            info.AddValue("TexturMatrix", this._texturMatrix);
            info.AddValue("OldTextureMatrix", this._oldTextureMatrix);
            info.AddValue("OldOffset", this._oldOffset);

            info.AddValue("parentElements", this.parentGuids);
        }
        #endregion

        /// <summary>
        /// Updaten der Öffnungsliste
        /// </summary>
        public void UpdateOpenings(bool createSurface)
        {
            // The current inner entries (index 1 and up) are copied first, so AddSurfaceContour
            // can reattach their settings by RefGuid to the rebuilt openings.
            var props = this.Props;

            var surfaceContours = new List<SurfaceContour>();
            for (int i = 1; i < props.Contours.Count; i++)
            {
                var surfaceContour = props.Contours[i];
                surfaceContours.Add(new SurfaceContour(surfaceContour));
            }

            // Both lists are trimmed down to the outer entry; each must hold at least one entry,
            // or RemoveRange receives a negative count.
            this._contours[0].Contours.RemoveRange(1, this._contours[0].Contours.Count - 1);
            props.Contours.RemoveRange(1, props.Contours.Count - 1);

            var foilObjects = new List<BaseWall>();

            // Each parent that resolves to an IAECElement contributes openings; parents that are
            // walls are collected for the coplanar-wall search below.
            foreach (Guid parentGuid in this.parentGuids)
            {
                var parentElement = this.Document.FindBaseObjectByGuid(parentGuid) as IAECElement;
                if (parentElement != null)
                {
                    this.AddOpeningContours(parentElement, createSurface, surfaceContours);

                    if (parentElement is BaseWall)
                    {
                        foilObjects.Add((BaseWall)parentElement);
                    }
                }
            }

            // For each parent wall, every other wall in every foil of every story and building is
            // checked for a side face lying in this surface's plane.
            foreach (BaseWall baseWall in foilObjects)
            {
                var baseWalls = new List<BaseWall>();
                foreach (BBuilding building in AECManager.GetEnvironment(this.Document).Buildings)
                {
                    foreach (BStory story in building.Stories)
                    {
                        foreach (CyCore.BFoil foil in story.Foils.BaseObjectList)
                        {
                            for (int i = 0; i < foil.BaseObjectList.Count; i++)
                            {
                                var tmp2 = foil.BaseObjectList[i] as BaseWall;

                                if (tmp2 != null && tmp2.ObjectGuid != baseWall.ObjectGuid)
                                {
                                    try
                                    {
                                        // Walls without solids are skipped before their faces are
                                        // queried.
                                        if (tmp2.Solids.Count == 0)
                                        {
                                            continue;
                                        }

                                        Poly3ExList wallFacePolys = tmp2.GetWallSideFacePolys(0, 0, false);
                                        Plane foilPlane = wallFacePolys.Count > 0 ? wallFacePolys[0].GetPolygonPlane() : null;

                                        // A wall matches when a side face normal nearly equals
                                        // this plane's normal and both plane distances agree after
                                        // rounding to 4 decimals, e.g. 2.50004 and 2.5; the face
                                        // from the false query is tried first, then the one from
                                        // the true query.
                                        if (foilPlane != null && foilPlane.Normal.NearEqual(this._plane.Normal))
                                        {
                                            double roundedPlaneD = Util.Round(this._plane.D, 4);
                                            if (roundedPlaneD.Equals(Util.Round(foilPlane.D, 4)))
                                            {
                                                baseWalls.Add(foil.BaseObjectList[i] as BaseWall);
                                                continue;
                                            }
                                        }

                                        wallFacePolys = tmp2.GetWallSideFacePolys(0, 0, true);
                                        if (wallFacePolys.Count > 0)
                                        {
                                            foilPlane = wallFacePolys[0].GetPolygonPlane();
                                            if (foilPlane.Normal.NearEqual(this._plane.Normal))
                                            {
                                                double roundedPlaneD = Util.Round(this._plane.D, 4);
                                                if (roundedPlaneD.Equals(Util.Round(foilPlane.D, 4)))
                                                {
                                                    baseWalls.Add(foil.BaseObjectList[i] as BaseWall);
                                                }
                                            }
                                        }
                                    }
                                    catch 
                                    {
                                    }
                                }
                            }
                        }
                    }
                }

                // Each matched wall adds its openings once per wall side whose normal nearly
                // equals this plane's normal, without trimming the outer polygon.
                foreach (BaseWall wall in baseWalls)
                {
                    foreach (object wallSide in wall.WallSides)
                    {
                        Vector3 normal = ((WallSide)wallSide).GetNormal();
                        if (normal != null && normal.NearEqual(this._plane.Normal))
                        {
                            this.AddOpeningContours(wall, false, surfaceContours);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Works in two modes: if any parent is a BaseSurfaceArea, that surface's holes are copied
        /// and the method returns without looking at the given element; otherwise the element's
        /// BaseOpening children become inner polygons.
        /// </summary>
        private void AddOpeningContours(IAECElement element, bool createSurface, List<SurfaceContour> surfaceContours)
        {
            foreach (Guid guid in this.parentGuids)
            {
                var surface = this.Document.FindBaseObjectByGuid(guid) as BaseSurfaceArea;
                if (surface != null)
                {
                    // Only a parent surface with inner polygons contributes anything; the method
                    // returns after the first parent surface either way.
                    if (surface.Contours[0].ContourCount > 1)
                    {
                        // This outer contour set is moved into its own local frame for the tests
                        // and moved back after the loop.
                        Matrix4 transform = this.Contours[0].GetPolygonPlane().CreateInverseMatrix();
                        this.Contours[0].Transform(transform);

                        Matrix4 surfaceTransform = surface.Contours[0].GetPolygonPlane().CreateInverseMatrix();

                        for (int i = 1; i < surface.Contours[0].Contours.Count; i++)
                        {
                            Poly3 contour = new Poly3(surface.Contours[0].Contours[i]);
                            contour.Transform(surfaceTransform);

                            // A hole is added when any outer vertex lies inside it or, checked at
                            // the last vertex, when any hole point lies inside the outer polygon.
                            // Example: a hole fully inside the outer polygon contains no outer
                            // vertex, so at the last vertex its first point is found inside and
                            // the hole is added.
                            for (int p = 0; p < this.Contours[0][0].PointCount; p++)
                            {
                                bool found = false;
                                Vector3 vertex3D = this.Contours[0][0].Points[p];
                                Vector3 vertex2D = new Vector3(vertex3D.x, vertex3D.y, 0);

                                if (!contour.IsPointInside(vertex2D, true, false))
                                {
                                    if (p != this.Contours[0][0].PointCount - 1)
                                    {
                                        continue;
                                    }

                                    // inner contour out of host's dimension
                                    foreach (Vector3 tmp3 in contour.Points)
                                    {
                                        if (this.Contours[0][0].IsPointInside(tmp3, true, false))
                                        {
                                            this.Contours[0].Contours.Add(contour);
                                            // The new entry reuses the RefGuid of the source
                                            // surface's property contour at the same index.
                                            this.AddSurfaceContour(surface.Props.Contours[i].RefGuid, surfaceContours);

                                            found = true;
                                            break;
                                        }
                                    }

                                    if (found)
                                    {
                                        break;
                                    }

                                    break;
                                }

                                this.Contours[0].Contours.Add(contour);
                                this.AddSurfaceContour(surface.Props.Contours[i].RefGuid, surfaceContours);
                                break;
                            }
                        }

                        this.Contours[0].Transform(transform.Inverse());
                    }

                    return;
                }
            }

            // Without children there are no openings to add.
            if (element == null || element.Children.Count <= 0)
            {
                return;
            }
            
            foreach (IAECElement tmp in element.Children)
            {
                var opening = tmp as BaseOpening;

                if (opening != null)
                {
                    // The opening outline is rotated about X, then about Z, then moved to the
                    // opening's position; the rotations do not commute, so their order matters.
                    Poly3 openingGeo = opening.GetOpeningPoly3(BaseOpening.OpeningContourType.Element);

                    if (openingGeo != null)
                    {
                        openingGeo.Rotate(
                            Vector3.zeroVector,
                            Vector3.unitX,
                            opening.RefNormalRotationXY);
                        openingGeo.Rotate(Vector3.zeroVector, Vector3.unitZ, opening.RefNormalRotationZ);

                        Vector3 translation = opening.Transformation.ExtractTranslate();
                        openingGeo.Translate(translation);

                        Plane openingPlane = openingGeo.GetPolygonPlane();

                        // Only openings whose plane is parallel to this surface, with either
                        // orientation of the normal, are considered.
                        if (openingPlane.Normal.NearEqual(this._plane.Normal)
                            || openingPlane.Normal.NearEqual(this._plane.Normal * -1))
                        {
                            // holeInHostGeometry stays true only if every opening vertex lies
                            // inside the outer polygon; pInsideHost becomes true if any does.
                            bool holeInHostGeometry = true;
                            bool pInsideHost = false;

                            for (int p = 0; p < openingGeo.Points.Count; p++)
                            {
                                Vector3 vertex = openingGeo.Points[p];
                                if (!this._contours[0][0].IsPointInside(vertex, true, true))
                                {
                                    holeInHostGeometry = false;
                                }
                                else
                                {
                                    // With createSurface set, an opening whose first vertex lies
                                    // inside the outer polygon may trim the outer polygon through
                                    // CopyZeroPointData.
                                    if (createSurface && p == 0)
                                    {
                                        this.CopyZeroPointData(openingGeo);
                                    }

                                    pInsideHost = true;
                                }
                            }

                            // When no opening vertex lies inside, the outer polygon's vertices are
                            // tested against the opening; only a first host vertex inside it
                            // triggers CopyZeroPointData.
                            if (!pInsideHost)
                            {
                                for (int p = 0; p < this._contours[0][0].Points.Count; p++)
                                {
                                    Vector3 vertex = this._contours[0][0].Points[p];
                                    if (openingGeo.IsPointInside(vertex, true, true))
                                    {
                                        if (createSurface && p == 0)
                                        {
                                            this.CopyZeroPointData(openingGeo);
                                        }
                                    }
                                }
                            }

                            // A partly outside opening is compared in the centred local frame by
                            // 2D bounding boxes and added if they intersect. Example: host box x
                            // -2..2, y -1..1 and opening box x 1.5..3, y 0..2 overlap, so the
                            // opening is added.
                            if (!holeInHostGeometry)
                            {
                                Matrix4 transform = this._contours[0].GetPolygonPlane().CreateInverseMatrix();

                                var polyClippHost = new Poly3(this._contours[0][0]);
                                polyClippHost.Transform(transform);

                                Vector3 center = new Vector3(polyClippHost.GetCenter());
                                Vector3 polyTrans = new Vector3(center.x, center.y, 0);
                                polyClippHost.Translate(-polyTrans);

                                var hostPoly2 = new Poly2();

                                foreach (Vector3 tmp3 in polyClippHost.Points)
                                {
                                    hostPoly2.Points.Add(new Vector2(tmp3.x, tmp3.y, 0));
                                }

                                polyClippHost = new Poly3(openingGeo);
                                polyClippHost.Transform(transform);
                                polyClippHost.Translate(-polyTrans);

                                {
                                    Poly2 polyClipp = new Poly2();

                                    foreach (Vector3 tmp3 in polyClippHost.Points)
                                    {
                                        polyClipp.Points.Add(new Vector2(tmp3.x, tmp3.y, 0));
                                    }

                                    // The intersection is tested in both directions before the
                                    // opening is rejected.
                                    pInsideHost = polyClipp.GetBBox().Intersect(hostPoly2.GetBBox());
                                    if (!pInsideHost)
                                    {
                                        pInsideHost = hostPoly2.GetBBox().Intersect(polyClipp.GetBBox());
                                    }

                                    if (pInsideHost)
                                    {
                                        this._contours[0].Contours.Add(new Poly3(openingGeo));
                                        this.AddSurfaceContour(((BaseObject)opening).ObjectGuid, surfaceContours);
                                    }
                                }
                            }

                            // An opening fully inside the outer polygon is added without the box
                            // test.
                            if (holeInHostGeometry)
                            {
                                this._contours[0].Contours.Add(new Poly3(openingGeo));
                                this.AddSurfaceContour(((BaseObject)opening).ObjectGuid, surfaceContours);
                            }
                        }
                    }
                }
            }
        }

        private void AddSurfaceContour(Guid guid, List<SurfaceContour> surfaceContours)
        {
            // A saved entry with the same RefGuid keeps its settings; otherwise a new inner entry
            // is created, inverted when direction is -1.
            var surfaceContour = surfaceContours.Find(b => b.RefGuid == guid);
            if (surfaceContour == null)
            {
                surfaceContour = new SurfaceContour(guid)
                {
                    InnerContour = true,
                    Inverted = this._direction == -1
                };
            }

            // Appending right after the polygon keeps Props.Contours[i] paired with polygon i; a
            // guid found twice adds the same entry object twice.
            this.Props.Contours.Add(surfaceContour);
        }

        /// <summary>
        /// The caller has already checked point 0 of the inner polygon; this loop stops at the
        /// first later point outside the outer polygon, so trimming runs only when every point lies
        /// inside. With fewer than two points nothing happens.
        /// </summary>
        private void CopyZeroPointData(Poly3 inner)
        {
            for (int outer = 1; outer < inner.Points.Count; outer++)
            {
                if (!this._contours[0][0].IsPointInside(inner.Points[outer], true, true))
                {
                    break;
                }

                if (outer == inner.Points.Count - 1)
                {
                    // Both polygons are moved into the outer contour's local frame and rounded to
                    // 5 decimals before clipping.
                    var transform = this._contours[0].GetPolygonPlane().CreateInverseMatrix();

                    var outerPoly2 = new Poly2();
                    this._contours[0].Transform(transform);
                    foreach (Vector3 point in this._contours[0][0].Points)
                    {
                        outerPoly2.Points.Add(new Vector2(Util.Round(point.x, 5), Util.Round(point.y, 5)));
                    }

                    inner.Transform(transform);

                    var innerPoly2 = new Poly2();
                    foreach (Vector3 point in inner.Points)
                    {
                        innerPoly2.Points.Add(new Vector2(Util.Round(point.x, 5), Util.Round(point.y, 5)));
                    }

                    // A difference clip of the two rounded polygons; the code expects at least one
                    // resulting polygon.
                    Poly2List result = Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference, innerPoly2, outerPoly2);
                    // When several pieces result, pieces whose area rounds below 1e-5 are dropped;
                    // the index is stepped back after each removal so no piece is skipped.
                    if (result.Count > 1)
                    {
                        for (int i = 0; i < result.Count; i++)
                        {
                            if (Math.Abs(Util.Round(result[i].Area, 4)) < 1e-05)
                            {
                                result.RemoveAt(i--);
                            }
                        }
                    }

                    // Any further piece is clipped against the first one by difference, and each
                    // clip result replaces the list.
                    if (result.Count > 1)
                    {
                        for (int i = 1; i < result.Count; i++)
                        {
                            Poly2 poly = result[i];
                            result = Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference, poly, result[0]);
                        }
                    }

                    // The first piece is cleaned of duplicate and unnecessary points and becomes
                    // the new outer polygon.
                    result[0].RemoveDuplicates();
                    result[0].RemoveUnnecessaryPoints();
                    outerPoly2 = result[0];

                    outerPoly2.RemoveUnnecessaryPoints();
                    outerPoly2.RemoveDuplicates();

                    // The new outer polygon gets z 0 in the local frame before the set is moved
                    // back to world space.
                    this._contours[0][0] = new Poly3();
                    foreach (Vector2 point in outerPoly2.Points)
                    {
                        this._contours[0][0].Points.Add(new Vector3(point.x, point.y, 0));
                    }

                    this._contours[0].Transform(transform.Inverse());
                    // The caller's inner polygon was transformed in place and is restored before
                    // returning.
                    inner.Transform(transform.Inverse());
                    return;
                }
            }
        }

        /// <summary>
        /// Outer surface contours
        /// </summary>
        public Poly3ExList Contours
        {
            get
            {
                return this._contours;
            }
        }

        /// <summary>
        /// Drehrichtung der Kontur <value>1</value> or <value>-1</value>
        /// </summary>
        public int Direction
        {
            // Either 1 or -1, as set in the main constructor or loaded from a stream.
            get { return this._direction; }
        }

        /// <summary>
        /// Plane of element symbol
        /// </summary>
        public Plane Plane
        {
            get { return this._plane; }
            set { this._plane = value;  }
        }

        #region Implementation of IReshapeable

        public bool IsModifiableBy(Brivelin.CyCore.ReshapeModifications modification)
        {
            return true;
        }

        /// <summary>
        /// Geometrischen Daten des Elementes
        /// </summary>
        public IGeo3D GeometricData
        {
            // Returns the outer polygon itself, not a copy.
            get { return this._contours[0][0]; }
        }

        /// <summary>
        /// Reshapeebene
        /// </summary>
        public Plane ReshapePlane
        {
            // Computed from the outer polygon on each access.
            get { return this._contours[0][0].GetPolygonPlane(); }
        }

        public bool IsReshapeableNumeric
        {
            get { return true; }
        }

        public AllowedReshapeViews AllowedViews
        {
            // Any assigned value is ignored; reshaping is always limited to the top view.
            set
            {
                // ignore
            }

            get
            {
                return AllowedReshapeViews.TopView;
            }
        }

        #endregion

        /// <summary>
        /// virtual on change
        /// </summary>
        /// <param name="reshapeData">neue reshapeDaten (nach der Änderung)</param>
        /// <param name="createUndoEntry">true = erstelle UndoAction</param>
        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
        {
            base.Reshape(reshapeData, createUndoEntry);

            // The new geometry replaces the outer polygon (null if it is not a Poly3); openings
            // are rebuilt before the solid, which reads them.
            this._contours[0][0] = reshapeData.newGeo as Poly3;
            this.UpdateOpenings(false);
            this.ConstructSolidGeometry();
        }

        /// <summary>
        /// add all relevant coordinate values to the list
        /// </summary>
        /// <param name="toggleOffsets">mapcoodinate values, all relevant</param>
        /// <param name="modification">current operation (e.g. Move)</param>
        /// <returns>true, if this list should be used</returns>
        public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
        {
            // Adds the vector from each outer vertex to the centre. Example: centre (2, 1, 0) and
            // vertex (0, 0, 0) give (2, 1, 0).
            Vector3 center = this._contours[0][0].GetCenter();
            foreach (Vector3 point in this._contours[0][0].Points)
            {
                toggleOffsets.Add(center - point);
            }

            return true;
        }

        public override ToolConstraint GetMutationConstraint(Brivelin.CyCore.Tools.Tool tool, Modifications modification)
        {
            // Translate, rotate, mirror and constrained modifications are held to the outer
            // contour's plane when any contour exists; all others use the base constraint.
            if ((FlagSet.AnyFlagsSet(modification, Modifications.Translate | Modifications.Rotate | Modifications.Mirror | Modifications.ConstrainedModify))
                && this._contours.Count > 0)
            {
                return new ToolConstraintSurface(this._contours[0].GetPolygonPlane());
            }

            return base.GetMutationConstraint(tool, modification);
        }

        /// <summary>
        /// fügt leistungsumfangsabhängig Workflow-Task-Aktionen hinzu
        /// </summary>
        /// <param name="customTasks"></param>
        /// <returns>flag: überträgt true das Flag false gibt es Standardverhalten</returns>
        public virtual bool AddCustomTasks(CustomTaskList customTasks)
        {
            // A null list throws; otherwise one task bound to the opening update handler is added
            // and true is returned.
            if (customTasks == null)
            {
                throw new BaseArgumentNullException("customTasks");
            }

            customTasks.Add(
                new CustomTask(
                    ResourceHelper.GetString("mnuUpdateOpenings"),
                    this.UpdateOpenings_EventHandler,
                    System.Windows.Forms.Shortcut.None));

            return true;
        }

        private void UpdateOpenings_EventHandler(object sender, EventArgs e)
        {
            // Visualization view managers are disabled during the update, and re-enabled in
            // finally only if they were enabled before, even when an exception skips the
            // reinsertion.
            var oldValue = this.objectDocument.DisableAllViewMans(ViewManEnableToggleFlags.Visualization);
            try
            {
                this.objectDocument.ViewManRemove(this, false);
                int oldContourCount = this.Contours[0].ContourCount;
                this.UpdateOpenings(false);

                // The solid is rebuilt when the polygon count changed, e.g. 3 before and 2 after,
                // or when any contour set still has more than one polygon.
                bool update = this.Contours[0].ContourCount != oldContourCount;
                foreach (Poly3Ex contour in this.Contours)
                {
                    if (contour.ContourCount > 1)
                    {
                        update = true;
                        break;
                    }
                }

                // The solid is rebuilt when there is at least one opening or the number of contours changed.
                if (update)
                {
                    this.ConstructSolidGeometry();
                }

                // The element is reinserted after its geometry is up to date.
                this.objectDocument.ViewManInsert(this, false);
            }
            finally
            {
                if (oldValue == true)
                {
                    this.objectDocument.EnableAllViewMans(true);
                }
            }
        }

        private static void CreateBorders(Poly2 poly, SurfaceContour border)
        {
            // Polygons without edges or with an area below 1e-5 are left unchanged.
            if (poly.EdgeCount < 1 || poly.Area < 1e-05)
            {
                return;
            }

            var line = new Line2();
            // One offset per edge, in edge order, as MoveEdgesParallelEx expects.
            double[] borderArray = new double[poly.EdgeCount];
            for (int i = 0; i < poly.EdgeCount; i++)
            {
                poly.GetEdge(i, line);
                double deltaX = line.p2.x - line.p1.x;
                double deltaY = line.p2.y - line.p1.y;

                // Each edge is classed by its direction: mostly +y takes LeftBorder, mostly +x
                // UpperBorder, mostly -y RightBorder, and everything else, ties included,
                // LowerBorder. Inverted swaps left with right and upper with lower; inner contours
                // negate the value. Example: (0,0) to (0,3) takes LeftBorder, while the tie (0,0)
                // to (3,3) falls through to LowerBorder.
                if ((deltaX < 0 && deltaY > 0 && deltaY > Util.Abs(deltaX)) || (deltaX >= 0 && deltaY > 0 && deltaY > deltaX))
                {
                    if (border.Inverted == false)
                    {
                        borderArray[i] = border.InnerContour ? -border.LeftBorder : border.LeftBorder;
                    }
                    else
                    {
                        borderArray[i] = border.InnerContour ? -border.RightBorder : border.RightBorder;
                    }
                }
                else if ((deltaX > 0 && deltaY > 0 && deltaX > deltaY) || (deltaX > 0 && deltaY <= 0 && deltaX > Util.Abs(deltaY)))
                {
                    if (border.Inverted == false)
                    {
                        borderArray[i] = border.InnerContour ? -border.UpperBorder : border.UpperBorder;
                    }
                    else
                    {
                        borderArray[i] = border.InnerContour ? -border.LowerBorder : border.LowerBorder;
                    }
                }
                else if ((deltaX > 0 && deltaY < 0 && deltaX < Util.Abs(deltaY)) || (deltaX <= 0 && deltaY < 0 && Util.Abs(deltaX) < Util.Abs(deltaY)))
                {
                    if (border.Inverted == false)
                    {
                        borderArray[i] = border.InnerContour ? -border.RightBorder : border.RightBorder;
                    }
                    else
                    {
                        borderArray[i] = border.InnerContour ? -border.LeftBorder : border.LeftBorder;
                    }
                }
                else
                {
                    if (border.Inverted == false)
                    {
                        borderArray[i] = border.InnerContour ? -border.LowerBorder : border.LowerBorder;
                    }
                    else
                    {
                        borderArray[i] = border.InnerContour ? -border.UpperBorder : border.UpperBorder;
                    }
                }
            }

            // Each edge is moved parallel by its own offset.
            poly.MoveEdgesParallelEx(borderArray);
        }

        #region Implementation of ISnapable

        /// <summary>
        /// Gibt an, ob dieses Objekt mit einem anderen Objekt snappen kann.
        /// </summary>
        /// <param name="otherSnabObject"></param>
        /// <returns></returns>
        public bool CheckValid(ISnapable otherSnabObject)
        {
            // Snapping is allowed with any other object.
            return true;
        }

        public SnapOptions SnapOptions
        {
            get { return SnapOptions.Vertex; }
        }

        /// <summary>
        /// Vektoren, die bei der Bewegung nicht beachtet werden sollen. Wird auf null gesetzt, wenn nichts ausgeschlossen werden soll.
        /// </summary>
        public Vector3List RestrictedDirs
        {
            get { return null; }
        }

        /// <summary>
        /// Geometrie, die für den Snap verwendet werden soll.
        /// </summary>
        public IGeo3D GetSnapGeo(ViewMan viewMan = null)
        {
            // Only 2D view managers get snap geometry, built from the element's 2D polygon; every
            // other case returns null.
            if (viewMan is ViewMan2D)
            {
                return new Poly3(this.GetPoly2D((ViewMan2D)viewMan));
            }

            return null;
        }

        /// <summary>
        /// Unterobjekttypen, die auch noch gesnappt werden sollen
        /// </summary>
        public List<Type> IncludeSnapTypes
        {
            get { return null; }
        }
        #endregion
    }
}
