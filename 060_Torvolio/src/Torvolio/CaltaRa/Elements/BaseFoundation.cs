/*
 * Models a raft foundation as a plan footprint polygon plus a transformation that carries its
 * height, and builds one swept solid per layout layer from them. Constructors and OnAppliedData
 * set the vertical position from the story level and foundation level. Move, Rotate, Reshape,
 * Mirror and group dissolving then keep the contour and texture points in step with the
 * transformation, and each of them rebuilds the solids. The length, area and volume queries read
 * the contour or those solids, and build the solids lazily when there are none.
 */
using System;
using System.Runtime.Serialization;
using System.Collections.Generic;
using System.Collections;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Hatchures;

using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;
using Torvolio.CySolid;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Foundation;



namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// A foundation element within a building (type Raft foundation).
    /// </summary>
    [Serializable()]
    public class BaseFoundation : AECElement, ILengthProvider, IAreaProvider, IVolumeProvider, IReshapeable, ICustomMirrorable
    {
        #region Private class fields

        /// <summary>
        /// The clip solid of the foundation
        /// </summary>
        private Solid clipSolid = null;

        /// <summary>
        /// The level of the foundation before applying new properties
        /// </summary>
        private double previousLevel;

        /// <summary>
        /// The 2D foot print of the foundation. The poly is built in positive winding direction (i.e. counter clockwise)
        /// </summary>
        private Poly2 contour = new Poly2();

        #endregion // Private class fields

        #region Constructors / Destructor / Initializers


        /// <summary>
        /// Parent node is Model Tree Model Node
        /// </summary>
        /// <param name="doc"></param>
        public BaseFoundation(Document doc, IAECModelNode parentNode) : base(doc)
        {
        }


        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source">The object to be copied.</param>
        public BaseFoundation(BaseFoundation source) : base(source)
        {
            // Fills this instance's own contour, created by the field initializer, from the
            // source's contour rather than assigning the source's Poly2 reference.
            this.Contour.CopyValuesFrom(source.Contour);
        }


        /// <summary>
        /// Deserialization constructor
        /// If you want to allow users to save data of your BaseObject derived class
        /// in a Cycas model file, you must provide a deserialization constructor like this,
        /// and implement GetObjectData according to your needs.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected BaseFoundation(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // GetValue throws when the stream has no "contour" entry; the catch then leaves the
            // empty Poly2 from the field initializer as the footprint.
            try
            {
                this.Contour = (Poly2)info.GetValue("contour", typeof(Poly2));
            }
            catch
            {
                // Do nothing, since Serialization for contour in AECElement doesn't exist
            }
        }


        /// <summary>
        ///  Constructor.
        /// </summary>
        /// <param name="doc">The CyDocument this object belongs to.</param>
        /// <param name="foil">The foil of the parent story</param>
        /// <param name="ctr">The foot print of the foundation</param>
        /// <param name="propsList">foundation properties</param>
        public BaseFoundation(Document doc, BFoil foil, Poly2 ctr, BasePropertiesCollList propsList)
            : base(doc)
        {
            // after scene linking redraw order of building objects is controlled by AECManager
            this.drawingPriority = AECManager.foundationDrawingPriority;

            // update build properties
            foreach (BaseProperties bp in propsList)
            {
                // Each property object is cloned, so this element does not share property
                // instances with the caller's list.
                this.objectProps.Add((BaseProperties)bp.Clone());
            }

            BStory story = (BStory)AECManager.GetStoryFromFoil(doc, foil);

            BaseFoundationProperties bfdProps = this.FoundationProps;
            // Puts the foundation's top at the story top, for example a story height of 3.0 and a
            // thickness of 0.3 give a level of 2.7.
            bfdProps.Level = story.Height - bfdProps.Thickness;     // foundation level corresponds to story top
            this.Layout.AdjustLayout((double)bfdProps.Thickness);

            // locate floor at default level
            this.transformation.Reset();
            Vector3 trans = new Vector3();
            // The element origin sits at story level plus foundation level; ConstructSolidGeometry
            // adds Thickness back to reach the top face.
            trans.z = story.Level + bfdProps.Level;
            this.transformation.Move(trans);

            // take over the given foot print and make its winding positive
            if (ctr != null)
            {
                // A null footprint keeps the empty contour from the field initializer; either way
                // the winding is then forced positive.
                this.Contour = new Poly2(ctr);
            }
            this.Contour.Winding = WindingRule.Positive;

            // clones corresponding foundation materials and creates a visualization material for each layer
            bfdProps.Materials.CloneOrInstantiateVisuMaterials();
            // make sure basis foundation material has visualization material defined
            bfdProps.Material.UpdateVisuMaterials(this.visualizationMaterials);

            // Requires the contour, properties, layout and transformation set above, since the
            // solids are derived from all of them.
            ConstructSolidGeometry();
        }


        /// <summary>
        /// Constructor for load config dialog
        /// </summary>
        /// <param name="poly"></param>
        /// <param name="propsList"></param>
        public BaseFoundation(Poly2 poly, IList propsList) : base((Document)null)
        {
            // Set only foundation properties
            Type bArea = typeof(BaseFoundation);
            // Only foundation properties of subtype 0 are kept and they are added without cloning;
            // any other entry in the list is ignored.
            foreach (object o in propsList)
            {
                BaseProperties prop = o as BaseProperties;
                if (prop != null && (prop.BaseObjectType == bArea && prop.BaseObjectSubType == 0))
                {
                    this.objectProps.Add(prop);
                }
            }

            // create foot print
            if (poly == null)
            {
                // With no polygon given, a closed 4 by 4 square centred on the origin is used,
                // with corners at plus and minus 2.
                double size = 2.0;
                this.Contour = new Poly2();
                this.Contour.Closed = true;
                this.Contour.Points.Add(new Vector2(-size, -size));
                this.Contour.Points.Add(new Vector2(size, -size));
                this.Contour.Points.Add(new Vector2(size, size));
                this.Contour.Points.Add(new Vector2(-size, size));
                this.Contour.Winding = WindingRule.Positive;
            }
            else
            {
                this.Contour = new Poly2(poly);
                this.Contour.Winding = WindingRule.Positive;
                // Shifts the copied polygon so that its first point lies at the origin; the shape
                // is kept but its absolute position is dropped.
                this.Contour.Translate(-this.Contour.Points[0].x, -this.Contour.Points[0].y);
            }

            this.FoundationProps.Material.UpdateVisuMaterials(this.visualizationMaterials);

            ConstructSolidGeometry();
        }

        #endregion //Constructors / Destructor / Initializers


        #region Overridden Public Methods

        /// <summary>
        /// Combines the plan centre of the contour with the height of the transformation's
        /// translation.
        /// </summary>
        public override Vector3 GetMutationOrigin(Modifications modification)
        {
            // this is z-translation of pol in ConstructSolidGeometry
            Vector3 nOrigin = new Vector3(this.Contour.GetCenter());
            nOrigin.z = this.transformation.ExtractTranslate().z;
            return nOrigin;
        }


        /// <summary>
        /// The contour holds absolute plan coordinates, so it is shifted here as well; only x and y
        /// are applied to it, while z stays in the transformation.
        /// </summary>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            base.Move(translation, createUndoEntry);
            this.Contour.Translate(translation.x, translation.y);

            BaseFoundationProperties fdProps = this.FoundationProps;
            // The two texture reference points move with the element, so the inverse texture
            // matrix built from them in ConstructSolidGeometry stays aligned with the footprint.
            if (fdProps.TexMat != null)
            {
                fdProps.TexMat[0].Translate(translation.x, translation.y, 0.0);
                fdProps.TexMat[1].Translate(translation.x, translation.y, 0.0);
            }

            // recalculate geometry
            this.ConstructSolidGeometry();
        }


        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            base.Rotate(center, axis, angle, createUndoEntry);

            BaseFoundationProperties fdProps = this.FoundationProps;
            // The plan contour is only rotated for rotations about the Z axis, and then by the
            // negated angle; a rotation about any other axis leaves the footprint unchanged.
            if (axis.NearEqual(Vector3.unitZ))
            {
                this.Contour.Rotate(new Vector2(center), 0.0 - angle);
            }

            // Texture points are rotated for every axis, including axes that leave the contour
            // unchanged.
            if (fdProps.TexMat != null)
            {
                fdProps.TexMat[0].Rotate(center, axis, angle);
                fdProps.TexMat[1].Rotate(center, axis, angle);
            }


            // recalculate geometry
            this.ConstructSolidGeometry();
        }


        public override List<HatchFillProperties> OrigFillProps
        {
            get
            {
                // Returns a new list holding the one foundation fill, so callers can change the
                // list without touching the properties.
                List<HatchFillProperties> fillProps = new List<HatchFillProperties>();
                fillProps.Add(this.FoundationProps.FillProps);
                return fillProps;
            }
        }


        public override LineProperties OrigLineProps
        {
            get
            {
                return this.FoundationProps.LineProps;
            }
        }


        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // In top view the footprint is drawn as a plan polygon; in section view the solids are
            // cut instead, with default line and empty fill.
            if (viewMan is ViewManTopView)
            {
                HatchFillProperties hfp = new HatchFillProperties(HatchFillProperties.Default);
                LineProperties lproperties = this.FoundationProps.LineProps;
                // With custom drawing on, CreateCustomDrawProps fills both line and hatch
                // attributes; otherwise the foundation's own fill replaces the default hatch.
                if (base.DrawCustom)
                {
                    // apply custom line and fill attributes
                    this.CreateCustomDrawProps(ref lproperties, ref hfp);
                }
                else
                {
                    // apply pattern definition for surface view
                    hfp = this.FoundationProps.FillProps;
                }

                Poly2 r2dPoly = new Poly2(this.Contour);
                viewMan.InsertPoly2(this, r2dPoly, lproperties, hfp, V2DObjectBehaviorFlags.Movable |
                            V2DObjectBehaviorFlags.ObjectTransformable | V2DObjectBehaviorFlags.None);
            }
            if (viewMan is ViewManSection)
            {
                this.InsertSolid2DRep(viewMan, LineProperties.Default, HatchFillProperties.Empty);
            }
        }


        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            // A null view manager is treated as top view and gets a copy of the plan contour, so
            // changing the result does not change the element.
            if (viewMan == null || viewMan is ViewManTopView)
            {
                return new Poly2(this.contour);
            }
            else
                return base.GetPoly2D(viewMan);
        }


        public override void ConstructSolidGeometry()
        {
            // clear old visualization stuff
            this.DisposeVisualizationObject(false);
            // clear old solid stuff
            base.ClearSolidGeometry();

            // With no contour the element is left with no solids, and area and volume queries then
            // return zero or null.
            if (this.Contour == null)
                return;

            BaseFoundationProperties fdProps = this.FoundationProps;

            // NOTICE: it would be more intuitive to choose top of the foundation as origin
            // but we keep surface of the story as origin. Therefore we move the polygon down
            Poly3 pol = new Poly3(this.contour, this.transformation.Matrix.Origin.z);
            pol.Winding = WindingRule.Negative; // neccessary to set hard because we manipulate the poly points later
            Vector3 trans = new Vector3(0, 0, fdProps.Thickness);
            pol.Translate(trans);
            // Points are cleaned before the validity check; a degenerate footprint returns here
            // with no solids at all.
            pol.RemoveUnnecessaryPoints();

            if (!pol.IsValid)
                return;

            Matrix34 invTexMat = null;
            // Texture mapping uses the two stored texture points if present, else the first and
            // last points of the raised polygon.
            if (fdProps.TexMat != null)
            {
                invTexMat = Matrix34.FromTwoPointsInvers(
                            new Vector3(fdProps.TexMat[0]),
                            new Vector3(fdProps.TexMat[1]));
            }
            else
            {
                invTexMat = Matrix34.FromTwoPointsInvers(
                        pol.Points[0],
                        pol.Points[pol.PointCount - 1]);
            }

            for (int i = 0; i < this.Layout.Layers.Count; ++i)
            {
                BaseLayer layer = this.Layout.Layers[i];
                // Each layer is swept downward by its width, starting at the top face, so layer 0
                // is the topmost.
                Vector3 sweepVec = new Vector3(0, 0, 0.0 - layer.Width);

                // Layers of zero width make no solid and do not lower the polygon; this keeps
                // solid indices shorter than layer indices whenever such layers exist.
                if (!sweepVec.LengthSquared.NearZero())
                {
                    Solid newsolid = new Solid();
                    // The same layout material index is passed three times, so every face of a
                    // layer's solid gets that layer's material.
                    newsolid.Sweep(pol, sweepVec,
                        Layout.Materials[i].VisuMaterialIndex,
                        Layout.Materials[i].VisuMaterialIndex,
                        Layout.Materials[i].VisuMaterialIndex);
                    newsolid.MaterialInfo = Layout.Materials[i];

                    this.Solids.Add(newsolid);

                    // go down for next layer
                    trans = new Vector3(0, 0, 0.0 - layer.Width);
                    // Lowering the polygon by the layer width stacks layers, for example widths
                    // 0.1 and 0.2 under a top at 3.0 give solids spanning 3.0–2.9 and 2.9–2.7.
                    pol.Translate(trans);

                    // All layers share one inverse texture matrix, so the texture lines up across
                    // layer boundaries.
                    newsolid.TextureMatrixInverted = invTexMat;
                }
            }
        }


        public override object CloneUndo()
        {
            // Keeps the object GUID so that an undo restore refers to the same element identity.
            return new BaseFoundation(this);
        }


        public override object Clone()
        {
            BaseFoundation clone = new BaseFoundation(this);
            // A plain clone gets a fresh GUID so it can exist beside the original as a separate
            // element.
            clone.objectGuid = Guid.NewGuid();
            return clone;
        }


        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            // Written under the same key the deserialization constructor reads, so saved files
            // round-trip the footprint.
            info.AddValue("contour", this.Contour);
        }


        public override void OnDeserialization(object sender)
        {
            base.OnDeserialization(sender);
        }

        #endregion // Overridden Public Methods


        #region Public Properties

        [AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.BaseObjectType)]
        public BaseFoundationProperties FoundationProps
        {
            get
            {
                // Looked up by type in the property list; the as-cast yields null if no foundation
                // properties are present.
                return this.objectProps.GetTypedObject(typeof(BaseFoundationProperties)) as BaseFoundationProperties;
            }
        }


        [AssignableProperty(typeof(ResourceHelper), "strLayoutProps", AssignablePropertyType.Layout)]
        public BaseLayoutProperties Layout
        {
            get
            {
                return this.objectProps.GetTypedObject(typeof(BaseLayoutProperties)) as BaseLayoutProperties;
            }
        }


        public Poly2 Contour
        {
            get
            {
                return this.contour;
            }
            set
            {
                this.contour = value;
            }
        }


        public Solid ClipSolid
        {
            get
            {
                if (this.clipSolid != null)
                {
                    this.clipSolid.Dispose();
                    if (this.Solids.Count > 0)
                    {
                        this.clipSolid = new Solid(this.Solids[0]);
                    }
                    else
                        this.clipSolid = new Solid();
                    return this.clipSolid;
                }
                return this.clipSolid;
            }
            private set
            {
                this.clipSolid = value;
            }
        }

        #endregion // Public Properties


        #region Public Methods

        /// <summary>
        /// Rebuilds the solids and, when asked, raises a StructureChanged event so listeners learn
        /// of the new geometry.
        /// </summary>
        public void Rebuild(bool fireChangedEvent)
        {
            this.ConstructSolidGeometry();
            if (fireChangedEvent)
                base.FireBaseObjectModifiedEvent (BaseObjectEventDescription.StructureChanged, null);
        }


        private void ConstructClipSolid()
        {
            if (this.ClipSolid != null)
                this.ClipSolid.Dispose();

            this.ClipSolid = new Solid();

            if (!this.Contour.IsValid)
                return;

            // Check if foot print is valid
            if (this.Contour.Area <= 0.0)
                return;

            // Sweeps the footprint upward by the full Thickness from the origin height, giving one
            // block for the whole foundation instead of one solid per layer.
            Solid s3 = new Solid();
            Vector3 height = new Vector3(0, 0, this.FoundationProps.Thickness);
            Poly3 contourPoly3 = new Poly3(this.Contour, this.transformation.Matrix.Origin.z);
            contourPoly3.RemoveUnnecessaryPoints();
            if (!contourPoly3.IsValid)
                return;
            contourPoly3.Winding = (WindingRule.Positive);
            s3.Sweep(contourPoly3, height);
            this.ClipSolid = Solid.Union(this.ClipSolid, s3);
        }


        /// <summary>
        /// Ensures solids exist and caches their face polygons, then returns +Z for the top surface
        /// or -Z for the underside as the normal to match.
        /// </summary>
        private Vector3 GetFoundationNormal(bool surfaceOnly)
        {
            if (base.solids == null || base.solids.Count == 0)
                this.ConstructSolidGeometry();

            // Face polygons are gathered only when the cache is empty, so they are derived once
            // from whatever solids exist at that moment.
            if (base.solidFacePolys.Count == 0)
            {
                foreach (Solid solid in base.solids)
                {
                    base.solidFacePolys.AddRange (solid.FacesPolys());
                }
            }

            if (surfaceOnly)
            {
                return Vector3.unitZ;
            }
            else
                return Vector3.unitZ.Inverted();
        }


        #endregion // Public Methods


        #region Intersection manager specialization


        public override bool IsHandledByAECManagerIntersection()
        {
            return true;
        }


        #endregion

        #region Event handlers


        protected override void OnApplyingData(ApplyingDataCancelEventArgs cancelEventArgs)
        {
            // Stores the level before new properties are applied; OnAppliedData needs it to
            // compute how far the level moved.
            this.previousLevel = this.FoundationProps.Level;
        }


        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            BaseFoundationProperties props = this.FoundationProps;
            if (props == null)
                return;

            if (this.Document != null && this.Foil != null)
            {
                BStory story = (BStory)AECManager.GetStoryFromFoil(this.Document, this.Foil);
                // The old translation is read before Reset, which clears it.
                Vector3 trans = this.transformation.ExtractTranslate();
                this.transformation.Reset();

                // Work out the vertical position drift of the element from the story level and foundation level 
                double levelDrift = (trans.z - (story.Level + props.Level));
                double foundationHeightChange = (props.Level - this.previousLevel);

                // and keep it between changes
                trans.z = story.Level + props.Level + levelDrift + foundationHeightChange;

                this.transformation.MoveTo(trans);

                this.ConstructSolidGeometry();
            }
        }


        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            this.ConstructSolidGeometry();
        }


        #endregion // Event handlers


        #region ILengthProvider Members

        public double GetLength(params object[] options)
        {
            // Returns the contour's perimeter length, or 0 when there is no contour.
            if (this.contour != null)
                return this.contour.Length;
            return 0.0;
        }

        public LengthResult GetLengthResult(params object[] options)
        {
            // The contour is lifted to the element's origin height so the length formula works in
            // 3D.
            return FormulaCreator.CreateLengthResult(new Poly3(
                this.contour,
                this.transformation.Matrix.Origin.z));
        }

        #endregion


        #region IAreaProvider Members

        public double GetArea(params object[] options)
        {
            bool surfaceOnly = true;
            // Get optional parameters
            if (options != null && options.Length != 0)
                if (options[0] != null && options[0] is bool)
                    surfaceOnly = (bool)options[0];

            Vector3 wantedNormal = this.GetFoundationNormal(surfaceOnly);

            // Returns the area of the first face whose plane normal matches, and 0 if none
            // matches, for example when no solids could be built.
            foreach (Poly3Ex pl in this.solidFacePolys)
            {
                if (pl.GetPolygonPlane().Normal.NearEqual(wantedNormal))
                {
                    return pl.Area;
                }
            }
            return 0.0;
        }


        public AreaResult GetAreaResult(params object[] options)
        {
            bool surfaceOnly = true;
            // Get optional parameters
            if (options.Length != 0)
                if (options[0] != null && options[0] is bool)
                    surfaceOnly = (bool)options[0];

            Vector3 wantedNormal = this.GetFoundationNormal(surfaceOnly);

            foreach (Poly3Ex pl in this.solidFacePolys)
            {
                if (pl.GetPolygonPlane().Normal.NearEqual(wantedNormal))
                {
                    // Same face choice as GetArea, but returns a formula result, or null when no
                    // face matches.
                    return FormulaCreator.CreateAreaResult(pl);
                }
            }
            return null;
        }

        #endregion


        #region IVolumeProvider Members

        public double GetVolume(params object[] options)
        {
            // ConstructSimpleSolid
            if (base.solids == null || base.solids.Count == 0)
                this.ConstructSolidGeometry();

            double vol = 0.0;
            // Total volume is the sum over all layer solids, after building them if there were
            // none.
            foreach (Solid s in this.Solids)
            {
                vol += s.Volume();
            }
            return vol;
        }


        public VolumeResult GetVolumeResult(params object[] options)
        {
            if (base.solids == null || base.solids.Count == 0)
                this.ConstructSolidGeometry();

            // Still no solids after a rebuild means the footprint or layers produced nothing to
            // measure.
            if (base.solids == null || base.solids.Count == 0)
                return null;

            // A clone of the first solid is the accumulator, and each further layer solid is
            // merged into it.
            Solid mergedSolid = (Solid)this.solids[0].Clone();
            for (int i = 1; i < this.solids.Count; ++i)
            {
                mergedSolid = Solid.Merge(mergedSolid, this.solids[i]);
            }
            return FormulaCreator.CreateVolumeResult(mergedSolid);
        }


        public bool IsModifiableBy(ReshapeModifications modification)
        {
            return true;
        }


        public bool AlwaysReshape3D
        {
            get { return false; }
        }


        public IGeo3D GeometricData
        {
            // The reshape geometry is the plan contour raised to the translation's height.
            get { return new Poly3(this.contour, this.transformation.ExtractTranslate().z); }
        }


        public Plane ReshapePlane
        {
            get
            {
                // Reshaping happens in a horizontal plane through the element's origin.
                return new Plane(Vector3.unitZ, this.transformation.Matrix.Origin);
            }
        }


        public bool IsReshapeableNumeric
        {
            get { return false; }
        }


        public AllowedReshapeViews AllowedViews
        {
            get { return AllowedReshapeViews.TopView; }
            set { }
        }


        public bool ResizeAtOnce
        {
            get { return false; }
        }


        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
        {
            base.Reshape(reshapeData, createUndoEntry);

            if (reshapeData != null && reshapeData.newGeo != null)
            {
                // Only Poly3 geometry is handled; any other reshape result leaves contour and
                // transformation unchanged.
                Poly3 p0 = reshapeData.newGeo as Poly3;
                if (p0 != null)
                {
                    Vector3 oldTrans = this.transformation.Matrix.Origin;
                    // Moves the origin to the new polygon's centre, which also takes over its
                    // height.
                    Vector3 offset = p0.GetCenter() - oldTrans;
                    this.transformation.Move(offset);

                    // The new footprint is the polygon projected along the Z axis into plan
                    // coordinates.
                    this.contour = new Poly2(p0, AxisType.ZAxis);

                    this.ConstructSolidGeometry();
                }
            }
        }


        public override void OnFoilLevelChanged(BStory story, double offset)
        {
        }


        public override void OnStoryLevelChanged(BStory story, double offset)
        {
            // The story level change is handled by the base class; the solids are then rebuilt to
            // match.
            base.OnStoryLevelChanged(story, offset);

            // rebuild geometry with moved height profile!
            this.ConstructSolidGeometry();
        }


        #endregion


        #region IModifiable Members

        public override bool IsMutableBy(Modifications modification)
        {
            // All modifications except Stretch are allowed.
            return modification != Modifications.Stretch;
        }


        #endregion IModifiable Members


        #region IGroupDissolvable Members

        public override void FinalizeGroupDissolving(bool move)
        {
            // Undoes the group's saved transformation on the contour first, then applies the
            // group's current one, so the plan footprint follows any movement made while grouped.
            this.contour.Transform(this.parentGroup.SavedGroup.Transformation.Inverse());
            this.contour.Transform(((BaseObject)this.parentGroup).Transformation.Matrix);

            base.FinalizeGroupDissolving(move);
        }

        #endregion IGroupDissolvable Members


        #region ICustomMirrorable Members

        public void Mirror(Line3 axis, bool createUndoEntry)
        {
            // Only the origin is mirrored as a point; the offset between the old and new origin is
            // then applied through Transform.
            Vector3 oldCenter = this.Transformation.ExtractTranslate();
            Vector3 newCenter = new Vector3(oldCenter);
            newCenter.Mirror(axis, true);
            // The contour is mirrored directly in plan, because it stores absolute plan
            // coordinates apart from the transformation.
            this.Contour.Mirror(new Line2(axis));
            Matrix4 m0 = new Matrix4();
            m0.InitTranslated(newCenter - oldCenter);

            this.Transform(m0, createUndoEntry);

            // Mirror the texture
            foreach (Transform3D tr in this.FoundationProps.TextureTransformList)
            {
                // Mirror only arround x direction in given editor
                tr.Mirror(new Plane(Vector3.unitX, Vector3.unitZ));
            }
        }

        #endregion ICustomMirrorable Members
    }
}
