/*
 * Models a ceiling slab as a plan contour plus a stack of layer solids, placed in height by the z
 * translation of the element's transformation. Constructors and story, foil and dialog handlers
 * set the level, thickness and contour. After a geometric change, ConstructSolidGeometry is called
 * to rebuild one swept solid per layout layer and then cut openings out of them. A separate clip
 * solid is built lazily and cached. The length, area and volume queries read the contour, the
 * layer solids or a cache of their face polygons, and rebuild the solids when none exist. Only the
 * contour and the automatic flag are written and read by the class's own serialization code.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Runtime.Serialization;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.V2D;
using Torvolio.CySolid;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyCore.Hatchures;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Ceiling;
using Torvolio.CaltaRa.Elements.Layer;
using System.Linq;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// A ceiling whose footprint is the contour in plan; x and y live in the contour, while height
    /// comes from the transformation's z translation, and layer solids hang downward from origin z
    /// plus Thickness.
    /// </summary>
    [Serializable]
    public class BaseCeiling : AECElement,
        ILengthProvider, IAreaProvider, IVolumeProvider, IReshapeable
    {
        #region Member

        /// <summary>
        /// Plan footprint and the source of the solids, the clip solid, the length and the 2D view
        /// polygon; the first two constructors set its winding to counter-clockwise.
        /// </summary>
        protected Poly2 contour;

        /// <summary>
        /// Set only by the first constructor when a story is given; an automatic ceiling refuses
        /// modifications and reshaping and follows story height changes and new-story presets,
        /// until AfterGroupDissolved clears it.
        /// </summary>
        protected Boolean automatic;

        #endregion

        #region Construction/(De)Serialization

        /// <param name="propsList">List of individual properties of this element.</param>
		public BaseCeiling(Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil, Poly2 poly, BStory story, System.Collections.IList propsList)
            : base(doc)
        {
            // poly and propsList are required here, while story may be null and is then looked up
            // from the foil.
            if (poly == null)
            {
                throw new Torvolio.PrilaZo.BaseArgumentNullException("poly");
            }

            if (propsList == null)
            {
                throw new Torvolio.PrilaZo.BaseArgumentNullException("propsList");
            }

            // Only property sets registered for exactly this class with sub type 0 are taken; any
            // other entries in the list are skipped.
            Type holdType = typeof(BaseCeiling);

            // insert individual properties for this ceiling
            foreach (object o in propsList)
            {
                BaseProperties prop = o as BaseProperties;
                if (prop != null
                    && prop.BaseObjectType == holdType
                    && prop.BaseObjectSubType == 0)
                {
                    // A clone of each matching set is stored, not the set from the caller's list,
                    // unlike the second constructor.
                    this.objectProps.Add((BaseProperties)prop.Clone());
                }
            }

            // default Ceiling is not automatic
            this.automatic = false;
            // build new automatic ceiling on story
            if (story != null)
            {
                // A given story marks the ceiling as automatic; without one the story is found
                // from the foil, and that lookup's result is used below without a null check.
                this.automatic = true;
            }
            else
            {
                story = AECManager.GetStoryFromFoil(doc, foil);
            }
            // Level is the offset of the slab bottom above the story level, so the slab top meets
            // the story height: story height 3.0 and thickness 0.25 give Level 2.75.
            this.CeilingProps.Level = story.Height - this.Thickness;

            // The layout is fitted to the thickness before any solid is built, because
            // ConstructSolidGeometry sweeps one solid per layout layer.
            this.Layout.AdjustLayout(this.Thickness);

            // The transformation carries only a z offset; x and y stay zero because the contour
            // already holds the plan position. Story level 6.0 and Level 2.75 put the slab bottom
            // at z 8.75.
            this.transformation.Reset();
            Vector3 levelOffset = new Vector3() { z = story.Level + this.CeilingProps.Level };
            this.transformation.Move(levelOffset);

            // Winding and point cleanup are applied to this new Poly2 instance.
            this.contour = new Poly2(poly);
            // First try to fix poly
            this.contour.Winding = Torvolio.CyMath.Util.WindingRule.CCW;
            // Redundant points are removed after the winding is set, so the solids are swept from
            // the cleaned outline.
            this.contour.RemoveUnnecessaryPoints();

            // Materials are prepared before ConstructSolidGeometry runs at the end of the
            // constructor.
            this.CeilingProps.Materials.CloneOrInstantiateVisuMaterials();
            this.CeilingProps.Material.UpdateVisuMaterials(this.visualizationMaterials);

            ConstructSolidGeometry();
        }

        /// <summary>
        /// Builds a ceiling without a document; matching property sets are stored as the caller's
        /// own objects, a null poly becomes a default square, and the transformation is left as the
        /// base constructor set it.
        /// </summary>
        public BaseCeiling(Poly2 poly, IList propsList)
            : base((Document)null)
        {
            Type holdType = typeof(BaseCeiling);

            // insert individual properties for this ceiling
            foreach (object o in propsList)
            {
                BaseProperties prop = o as BaseProperties;
                if (prop != null
                    && prop.BaseObjectType == holdType
                    && prop.BaseObjectSubType == 0)
                {
                    this.objectProps.Add(prop);
                }
            }

            // default Ceiling is not automatic
            this.automatic = false;

            // poly is null, replace with default
            if (poly == null)
            {
                // default Ceiling size
                const double cMinDefCeilingSize = 2;
                // The default outline runs from -2 to 2 on both axes: a 4 by 4 square of area 16
                // centred on the origin.
                this.contour = new Poly2();
                this.contour.Closed = true;
                this.contour.Points.Add(new Vector2(-cMinDefCeilingSize, -cMinDefCeilingSize));
                this.contour.Points.Add(new Vector2(cMinDefCeilingSize, -cMinDefCeilingSize));
                this.contour.Points.Add(new Vector2(cMinDefCeilingSize, cMinDefCeilingSize));
                this.contour.Points.Add(new Vector2(-cMinDefCeilingSize, cMinDefCeilingSize));
                this.contour.Winding = Torvolio.CyMath.Util.WindingRule.CCW;
            }
            else
            {
                // The caller's poly object itself becomes the contour, so its winding change and
                // translation below are visible to the caller.
                this.contour = poly;
                this.contour.Winding = Torvolio.CyMath.Util.WindingRule.CCW;
                // Points[0] is read after the winding change, so the first point of the reoriented
                // polygon moves to the origin; a first point at (5, 3) shifts every point by (-5,
                // -3).
                this.contour.Translate(-poly.Points[0].x, -poly.Points[0].y);
            }

            this.CeilingProps.Material.UpdateVisuMaterials(this.visualizationMaterials);

            ConstructSolidGeometry();
        }

        /// <summary>
        /// Copy constructor used by Clone and CloneUndo; the contour is cloned, the flag copied,
        /// and no geometry is rebuilt here.
        /// </summary>
        public BaseCeiling(BaseCeiling source)
            : base(source)
        {
            this.contour = (Poly2)source.contour.Clone();
            // automatic
            this.automatic = source.automatic;
        }

        #region (De)Serialization

        /// <summary>
        /// Reads the two keys GetObjectData writes; SerializationInfo.GetValue throws when a key is
        /// absent, so both must be present in stored data.
        /// </summary>
        protected BaseCeiling(SerializationInfo b, StreamingContext c)
            : base(b, c)
        {
            this.contour = (Poly2)b.GetValue("Contour", typeof(Poly2));
            // automatic
            this.automatic = (Boolean)b.GetValue("Automatic", typeof(Boolean));
        }

        #endregion

        #endregion

        #region FilteredObject

        /// <summary>
		/// Moves object by a translation vector.
		/// </summary>
		public override void Move(Vector3 translation, bool createUndoEntry)
        {
            // The base call handles the transformation; the contour only takes the x and y parts,
            // since height lives in the transformation.
            base.Move(translation, createUndoEntry);

            this.contour.Translate(translation.x, translation.y);

            // The two texture anchor points move with the slab so the texture mapping built in
            // ConstructSolidGeometry keeps its place on the surface.
            BaseCeilingProperties ceilingProps = this.CeilingProps;
            if (ceilingProps.TexMat != null)
            {
                ceilingProps.TexMat[0].Translate(translation.x, translation.y, 0);
                ceilingProps.TexMat[1].Translate(translation.x, translation.y, 0);
            }

            ConstructSolidGeometry();
        }

        /// <summary>
		/// Rotates object around the center by a specified angle along the axis.
		/// </summary>
		/// <param name="center">The center object is rotated around.</param>
		/// <param name="axis">The axis object is rotated arround.</param>
		/// <param name="angle">The angle by which object is rotated.</param>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            // The contour is rotated by the negated angle, and only when the axis is near the z
            // axis; for any other axis the contour stays as it is while the texture anchors still
            // rotate.
            base.Rotate(center, axis, angle, createUndoEntry);

            // euclidean
            if (axis.NearEqual(Vector3.unitZ))
            {
                this.contour.Rotate(new Vector2(center), -angle);
            }

            if (this.CeilingProps.TexMat != null)
            {
                this.CeilingProps.TexMat[0].Rotate(center, axis, angle);
                this.CeilingProps.TexMat[1].Rotate(center, axis, angle);
            }

            ConstructSolidGeometry();
        }

        /// <summary>
		/// Transforms object using a transformation matrix.
		/// </summary>
		public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            // The contour takes the full matrix, and the solids are rebuilt from it.
            base.Transform(matrix, createUndoEntry);

            this.contour.Transform(matrix);
            ConstructSolidGeometry();
        }

        /// <summary>
		/// Description of the entire object.
		/// </summary>
		public override string ItemDescription
        {
            get
            {
                // With a length unit configured, the base description is followed by the formatted
                // thickness in parentheses; otherwise the base description is returned alone.
                Unit unit = Torvolio.CyCore.Application.Settings.Unit.Units[(int)UnitType.Length];
                if (unit != null)
                {
                    return string.Format("{0} ({1})", base.ItemDescription, unit.FormatValue(this.Thickness, true));
                }

                return base.ItemDescription;
            }
        }

        /// <summary>
		/// Any operation ?
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
        {
            // Element that is automatically built is not modifiable
            if (this.automatic)
            {
                // An automatic ceiling refuses every modification kind.
                return false;
            }

            // changing height of story breaks correlation between this element and story
            if (FlagSet.AnyFlagsSet(modification, Modifications.MoveZ | Modifications.MoveZ | Modifications.MoveZ))
            {
                return false;
            }

            return true;
        }

        public override Vector3 GetMutationOrigin(Modifications modification)
        {
            // Plan centre of the contour combined with the slab's current z.
            return new Vector3(this.contour.GetCenter()) { z = this.transformation.ExtractTranslate().z };
        }

        /// <summary>
        /// Re-applies dialog data: the z placement is recomputed from the story and Level, then
        /// solids and visuals are refreshed according to the dialog's change reason.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            // Adjust z coordinate
            if (this.Document != null && this.Foil != null)
            {
                // find story below
                BStory story = AECManager.GetStoryFromFoil(this.Document, this.Foil);
                // The x and y translation is kept and only z is replaced; story level 3.0 and
                // Level 2.75 give z 5.75.
                Vector3 levelOffset = this.transformation.ExtractTranslate();
                this.transformation.Reset();
                levelOffset.z = story.Level + this.CeilingProps.Level;
                this.transformation.Move(levelOffset);
            }

            // Set material if event args are not set
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                this.CeilingProps.Material.UpdateVisuMaterials(this.visualizationMaterials);
                ConstructSolidGeometry();
                this.visualizationObject = CreateVisualizationObject();
                return;
            }

            // Layout and material changes rebuild the solids; line and height changes only update
            // the existing visualization; any other reason does nothing beyond the base call.
            CyDialogChangeEventArgs args = eventArgs.EventArgs;

            switch (args.Reason)
            {
                case DialogChangeReason.LayoutChanged:
                    ConstructSolidGeometry();
                    this.visualizationObject = CreateVisualizationObject();
                    break;

                case DialogChangeReason.MaterialChanged:
                    ConstructSolidGeometry();
                    this.visualizationObject = CreateVisualizationObject();
                    break;

                case DialogChangeReason.LineChanged:
                    this.CeilingProps.Material.UpdateVisuMaterials(this.visualizationMaterials);
                    UpdateVisualizationObject();
                    break;

                case DialogChangeReason.HeightChanged:
                    UpdateVisualizationObject();
                    break;
            }
        }

        #endregion

        #region BaseObject

        /// <summary>
		/// Clones object and assigns new ObjectGuid.
		/// </summary>
		public override object Clone()
        {
            //Invokes copy constructor and assigns clone a new GUID.
            return new BaseCeiling(this) { objectGuid = Guid.NewGuid() };
        }

        /// <summary>
		/// Clones object that is used by Undo/Redo mechanism.
		/// </summary>
		public override object CloneUndo()
        {
            // Unlike Clone, the undo copy keeps the same object GUID.
            return new BaseCeiling(this);
        }

        /// <summary>
        /// Top views get the contour with line properties and, only when UseMaterialFillProps is
        /// set, the fill; section views get the solids' cut; other view types get nothing from this
        /// method.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            if (viewMan is ViewManTopView)
            {
                // The view receives a new polygon built from the contour rather than the contour
                // field itself.
                Poly2 poly2 = new Poly2(this.Contour);

                if (this.CeilingProps.UseMaterialFillProps)
                {
                    viewMan.InsertPoly2(this, poly2, this.CeilingProps.LineProps, this.CeilingProps.FillProps, V2DObjectBehaviorFlags.Snapable | V2DObjectBehaviorFlags.HighlightableByDrawingLayer | V2DObjectBehaviorFlags.Movable);
                }
                else
                {
                    viewMan.InsertPoly2(this, poly2, this.CeilingProps.LineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.Snapable | V2DObjectBehaviorFlags.HighlightableByDrawingLayer | V2DObjectBehaviorFlags.Movable);
                }
            }

            if (viewMan is ViewManSection)
            {
                this.InsertSolid2DRep(viewMan, LineProperties.Default, HatchFillProperties.Empty);
            }
        }

        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            // A null view manager is treated like a top view; other views defer to the base.
            if (viewMan == null || viewMan is ViewManTopView)
            {
                return new Poly2(this.contour);
            }

            return base.GetPoly2D(viewMan);
        }

        #endregion

        #region IReconstructible

        /// <summary>
        /// After references are restored, visualization materials are refreshed and Thickness is
        /// resynced from a layout that has layers; an empty or missing layout leaves the stored
        /// thickness.
        /// </summary>
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();

            CeilingProps.Material.UpdateVisuMaterials(this.visualizationMaterials);

            if (this.Layout != null && this.Layout.Layers.Count > 0)
            {
                // The Thickness setter also refits the layout to the value it is given.
                this.Thickness = this.Layout.Thickness;
            }
        }

        /// <summary>
        /// Openings that lack both an element contour and any contours are repaired first when they
        /// are holes, so the cut in ConstructSolidGeometry has outlines to use.
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();

            // if date is not correct in profile open, repair it
            foreach (BaseOpening bo in Openings)
            {
                if (bo.ElementContour == null)
                {
                    if (bo.Contours == null || bo.Contours.Count < 1)
                    {
                        BaseHole hole = bo as BaseHole;
                        if (hole != null)
                        {
                            hole.UpdateHole(true, true);
                        }
                    }
                }
            }
            ConstructSolidGeometry();
        }

        #endregion

        #region IAECElement

        /// <summary>
        /// Adds one offset per contour point, built from the contour centre and that point, with z
        /// left at zero.
        /// </summary>
        public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
        {
            Vector2 center = this.contour.GetCenter();
            foreach (Vector2 v in this.contour.Points)
            {
                Vector3 difference = new Vector3(center.Subtracted(v));
                toggleOffsets.Add(difference);
            }
            return true;
        }

        #endregion

        #region IReshapable

        /// <summary>
        /// Reshaping is refused only for automatic ceilings.
        /// </summary>
        public bool IsModifiableBy(ReshapeModifications modification)
        {
            if (this.Automatic)
            {
                return false;
            }

            return true;
        }

        public bool AlwaysReshape3D
        {
            get { return false; }
        }

        /// <summary>
        /// The contour lifted to the slab's current z, as the geometry handed to reshaping.
        /// </summary>
        public IGeo3D GeometricData
        {
            get
            {
                return new Poly3(this.contour, this.transformation.ExtractTranslate().z);
            }
        }

        /// <summary>
        /// Horizontal plane through the transformation origin.
        /// </summary>
        public Plane ReshapePlane
        {
            get
            {
                return new Plane(Vector3.unitZ, this.transformation.Matrix.Origin);
            }
        }

        public bool IsReshapeableNumeric
        {
            get { return false; }
        }

        /// <summary>
        /// The setter ignores any value; reshaping stays limited to the top view.
        /// </summary>
        public AllowedReshapeViews AllowedViews
        {
            get { return AllowedReshapeViews.TopViewOnly; }
            set { }
        }

        public bool ResizeAtOnce
        {
            get { return true; }
        }

        #endregion

        #region IElement

        /// <summary>
        /// Singular, plural and genitive names come from resources; other cases use the base name.
        /// </summary>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                case TypeNameCase.Singular: return ResourceHelper.GetString("strCeilingSingular");
                case TypeNameCase.Plural: return ResourceHelper.GetString("strCeilingPlural");
                case TypeNameCase.Genitive: return ResourceHelper.GetString("strCeilingGenitive");
                default: return base.GetTypeName(nameCase);
            }
        }

        /// <summary>
		/// Prepares the page dialog needed to modify element
		/// </summary>
		public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            if (args == null)
            {
                return null;
            }

            args.PageDialog.Text = ResourceHelper.GetString("strCeilingSingular");

            IList pagesArr = AddDialogPages(args);

            args.PageDialog.DataEventHandling = PageEventHandlingType.PageDialog | PageEventHandlingType.DataEventHandlers;

            return pagesArr;
        }

        #endregion

        #region BaseElement

        /// <summary>
        /// Only Poly3 geometry is handled; anything else leaves the ceiling unchanged after the
        /// base call.
        /// </summary>
        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
        {
            base.Reshape(reshapeData, createUndoEntry);
            if (reshapeData != null && reshapeData.newGeo != null)
            {
                Poly3 poly3 = reshapeData.newGeo as Poly3;
                if (poly3 != null)
                {
                    // The transformation moves by the offset from the current origin to the new
                    // polygon's centre, z included: origin (0, 0, 5) and centre (3, 4, 5) give a
                    // move of (3, 4, 0); the new contour is then the polygon projected along z.
                    Vector3 pot = this.transformation.Matrix.Origin;
                    Vector3 offset = poly3.GetCenter() - pot;
                    this.transformation.Move(offset);
                    this.contour = new Poly2(poly3, Torvolio.CyMath.Util.AxisType.Z);
                    ConstructSolidGeometry();
                }
            }
        }

        /// <summary>
        /// Override base and automatically update visualization object if it is null
        /// </summary>
        public override ISceneNode GetVisualizationObject()
        {
            // Whether the node was missing is read before the base call, so a node the base call
            // supplies is refreshed once through UpdateVisualizationObject.
            bool mustUpdate = this.visualizationObject == null;
            ISceneNode visuNode = base.GetVisualizationObject();
            if (mustUpdate)
            {
                UpdateVisualizationObject();
            }
            return visuNode;
        }

        /// <summary>
        /// Drops the visualization object and old solids, then sweeps each layer, stacking from the
        /// slab top downward, and finally cuts the openings. It runs after each geometric change
        /// listed in this class.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            // clear visu object
            DisposeVisualizationObject(false);

            // clear older solid geometry
            base.ClearSolidGeometry();

            // An invalid contour, or an area that is non-positive or within 1e-05 of zero, ends
            // the rebuild with no solids and without touching the clip solid.
            Poly2 p = this.contour;
            // degenerate contour
            if (p.IsValid == false)
            {
                return;
            }

            // degenerate contour
            if (p.Area <= 0 || p.Area.NearZero(1e-05))
            {
                return;
            }

            // The clip solid is rebuilt here so it follows every contour and placement change that
            // rebuilds the layers.
            buildClipSolid();

            // The polygon starts at origin z and is lifted by Thickness to the slab top; origin z
            // 2.7 and thickness 0.3 start the stack at 3.0.
            Poly3 bottomPoly = new Poly3(this.contour, this.transformation.Matrix.Origin.z);
            bottomPoly.Winding = Torvolio.CyMath.Util.WindingRule.CW;
            Vector3 levelTranslation = new Vector3(0, 0, this.Thickness);
            bottomPoly.Translate(levelTranslation);

            bottomPoly.RemoveUnnecessaryPoints();

            if (bottomPoly.IsValid == false)
            {
                return;
            }

            // Texture mapping comes from the two stored anchor points, or else from the first and
            // last points of the top polygon; the same inverted matrix is shared by every layer
            // solid.
            Matrix34 matInv;
            if (this.CeilingProps.TexMat != null)
            {
                matInv = Matrix34.FromTwoPointsInvers(new Vector3(this.CeilingProps.TexMat[0]), new Vector3(this.CeilingProps.TexMat[1]));
            }
            else
            {
                matInv = Matrix34.FromTwoPointsInvers(bottomPoly.Points[0], bottomPoly.Points[bottomPoly.PointCount - 1]);
            }

            // Layout.Materials is indexed in step with Layers, so it needs at least as many
            // entries; layer widths 0.1 then 0.2 from 3.0 give solids spanning 3.0 to 2.9 and 2.9
            // to 2.7.
            for (int i = 0; i < this.Layout.Layers.Count; ++i)
            {

                BaseLayer layer = this.Layout.Layers[i];

                Vector3 extrusionDirection = new Vector3(0.0, 0.0, -layer.Width);
                // A zero-width layer adds no solid and does not move the polygon down.
                if (!extrusionDirection.LengthSquared.NearZero())
                {
                    Solid solid = new Solid();
                    solid.Sweep(bottomPoly, extrusionDirection, this.Layout.Materials[i].VisuMaterialIndex, this.Layout.Materials[i].VisuMaterialIndex, this.Layout.Materials[i].VisuMaterialIndex);
                    solid.MaterialInfo = this.Layout.Materials[i];
                    this.Solids.Add(solid);
                    levelTranslation = new Vector3(0, 0, -layer.Width);
                    bottomPoly.Translate(levelTranslation);

                    solid.TextureMatrixInverted = matInv;
                }
            }

            // cut out Ceiling with ceiling Openings...
            this.CutOutOpenings();
        }

        /// <summary>
        /// Intersections for this element are handled by the AEC manager.
        /// </summary>
        public override bool IsHandledByAECManagerIntersection()
        {
            return true;
        }

        public override int AddChildElement(IAECElement childElement, bool undoRedo)
        {
            int ret = base.AddChildElement(childElement, undoRedo);
            // Only a successfully added opening (non-negative index) is cut out at once. The scene
            // node and the faces the area reads are dropped so they are made again with the hole.
            if (ret >= 0 && childElement is BaseOpening)
            {
                CutOutOpening(childElement as BaseOpening);
                DisposeVisualizationObject(false);
                solidFacePolys.Clear();
            }
            return ret;
        }

        /// <summary>
        /// A removed opening leaves the ceiling, so its views are removed, the solids rebuilt
        /// without that cut, and the views inserted again.
        /// </summary>
        public override void RemoveChildElement(IAECElement childElement, bool undoRedo)
        {
            base.RemoveChildElement(childElement, undoRedo);
            if (childElement is BaseOpening)
            {
                this.Document.ViewManRemove(this, true);
                ConstructSolidGeometry();
                this.Document.ViewManInsert(this, true);
            }
        }

        /// <summary>
        /// For an automatic ceiling whose thickness differs from the story's preset, the slab is
        /// moved and resized so its top stays put: thickness 0.3 and preset 0.2 move the bottom up
        /// 0.1, add 0.1 to Level and set thickness 0.2.
        /// </summary>
        public override void OnNewStoryInserted(BStory story, double offset)
        {
            base.OnNewStoryInserted(story, offset);
            if (this.automatic && !this.Thickness.NearEqual(story.Props.CeilingHeightPreset))
            {
                Vector3 translationDelta = new Vector3(0, 0, this.Thickness - story.Props.CeilingHeightPreset);
                // base.Move is used so the contour and texture anchors are not shifted again and
                // the rebuild happens once below.
                base.Move(translationDelta, false);
                this.Level += translationDelta.z;
                this.CeilingProps.Level = this.Level;
                this.Thickness = story.Props.CeilingHeightPreset;
                ConstructSolidGeometry();
            }
            // The clip solid is rebuilt for every ceiling, automatic or not.
            buildClipSolid();
        }

        public override void OnStoryLevelChanged(BStory story, double offset)
        {
            // Only the solids are rebuilt; the z placement is left to the base call.
            base.OnStoryLevelChanged(story, offset);
            ConstructSolidGeometry();
        }

        public override void OnStoryHeightChanged(BStory story, double offset)
        {
            base.OnStoryHeightChanged(story, offset);
            // Automatic ceilings follow the story height: both the placement and Level rise by
            // offset, and the clip solid is rebuilt; the layer solids are not rebuilt in this
            // method.
            if (this.automatic)
            {
                Vector3 translationDelta = new Vector3(0, 0, offset);
                base.Move(translationDelta, false);
                this.CeilingProps.Level += offset;
                buildClipSolid();
            }
        }

        public override void OnFoilLevelChanged(BStory story, double offset)
        {
            // Only automatic ceilings react, by lowering Level by offset: Level 2.75 and offset
            // 0.5 give 2.25; the transformation and the base method are not touched.
            if (this.automatic)
            {
                this.CeilingProps.Level -= offset;
            }
        }

        /// <summary>
        /// Level is stored in the ceiling properties and is the height of the slab bottom above the
        /// story level.
        /// </summary>
        public override double Level
        {
            get { return this.CeilingProps.Level; }
            set { this.CeilingProps.Level = value; }
        }

        /// <summary>
        /// Only a child-modified event sent by the story that owns this ceiling's AEC foil triggers
        /// a new modified event; other senders, foils and descriptions stop after the base call.
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            base.UpdateModified(eventArgs);

            if (eventArgs.Description == BaseObjectEventDescription.ChildElementModified)
            {
                BStory changedStory = eventArgs.Sender as BStory;
                if (changedStory == null)
                {
                    return;
                }
                BFoilAEC foil = this.Foil as BFoilAEC;
                if (foil == null)
                {
                    return;
                }

                BStory foilStory = AECManager.GetStoryFromFoil(this.Document, foil);
                if (foilStory != null && changedStory == foilStory)
                {
                    // Calculate and redraw
                    this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.ChildElementModified, null, true);
                }
            }
        }

        /// <summary>
        /// Reacts only to events sent by one of this ceiling's openings, and returns after handling
        /// the first match.
        /// </summary>
        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            base.OnBaseObjectNotification(eventArgs);

            foreach (BaseOpening bo in Openings)
            {
                if (bo == eventArgs.Sender)
                {
                    switch (eventArgs.Description)
                    {
                        // Case 1.1.
                        // (MODIFIED/CYMATHMODIFIED/ELEMENTATTACHED/ELEMENTDETACHED/ELEMENTVISIBILITYCHANGED), refresh everything
                        case BaseObjectEventDescription.ChildElementModified:
                        case BaseObjectEventDescription.Modified: // the MODIFIED of an opening reshaped in place (a stair's hole)
                        case BaseObjectEventDescription.ModifiedPropertyReactive:
                        case BaseObjectEventDescription.ChildElementAttached:
                        case BaseObjectEventDescription.ChildElementDetached:
                        case BaseObjectEventDescription.ChildElementVisibilityChanged:
                        case BaseObjectEventDescription.ChildElementVisuPropsChanged:
                            // Reactive events are ignored to avoid handling the same change twice.
                            if (eventArgs.Reactive)
                            {
                                return;
                            }
                            // View managers are re-enabled only when this call was the one that
                            // disabled them, and the finally block does so even if rebuilding
                            // throws.
                            bool solved = Document.DisableAllViewMans(this.ViewManUpdateFlags);
                            try
                            {
                                this.Document.ViewManRemove(this, false);

                                this.ConstructSolidGeometry();

                                this.Document.ViewManInsert(this, false);
                            }
                            finally
                            {
                                if (solved)
                                {
                                    Document.EnableAllViewMans(true);
                                }
                            }
                            return;

                        // Case 1.2.
                        // Reconstruct solid geometry for this Ceiling, and do not refresh 2D
                        case BaseObjectEventDescription.GeoPropModified:
                        case BaseObjectEventDescription.GeoPropModifiedReactive:
                        case BaseObjectEventDescription.Deleted: // a deleted opening leaves the ceiling, as it leaves a floor (BaseFloor)

                            // These events first remove the opening and then rebuild; the return
                            // right after keeps the foreach from continuing over the collection
                            // RemoveOpening has changed.
                            solved = Document.DisableAllViewMans(this.ViewManUpdateFlags);

                            try
                            {
                                this.Document.ViewManRemove(this, false);
                                this.RemoveOpening(bo);

                                this.ConstructSolidGeometry();

                                this.Document.ViewManInsert(this, false);
                            }
                            finally
                            {
                                if (solved)
                                {
                                    Document.EnableAllViewMans(true);
                                }
                            }

                            return;
                    }
                }
            }
        }

        #endregion


        #region ISerializable

        /// <summary>
        /// Writes the keys the deserialization constructor reads; both must keep the same names and
        /// types.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("Contour", this.contour);
            info.AddValue("Automatic", this.automatic);
        }

        #endregion

        #region IProvider

        #region ILengthProvider

        /// <summary>
		/// Length of contour
		/// </summary>
		public double GetLength(params object[] options)
        {
            // Perimeter length of the contour, or 0 when there is no contour.
            if (this.contour != null)
            {
                return this.contour.Length;
            }
            return 0.0;
        }

        /// <summary>
		/// Length of contour
		/// </summary>
		public LengthResult GetLengthResult(params object[] options)
        {
            // The contour is lifted to the slab origin z before the length result is built.
            return FormulaCreator.CreateLengthResult(new Poly3(this.contour, this.transformation.Matrix.Origin.z));
        }

        #endregion

        #region IAreaProvider

        /// <summary>
		/// Returns area of Ceiling interior or exterior surface
		/// </summary>
		/// <param name="options">Use false for exterior side of wall</param>
		public double GetArea(params object[] options)
        {
            // The first option, when it is a bool, picks the side: true or absent means the face
            // with an upward normal, false the face with a downward normal.
            bool interior = true;
            if (options.Length > 0 && options[0] != null && options[0] is bool)
            {
                interior = (bool)options[0];
            }

            Vector3 normal = getNormalByInteriorExterior(interior);

            // The first cached face whose plane normal is near the chosen direction gives the
            // area; other faces with the same normal are not added, and no match gives 0.
            foreach (Poly3Ex poly in this.solidFacePolys)
            {
                if (poly.GetPolygonPlane().Normal.NearEqual(normal))
                {
                    return poly.Area;
                }
            }

            return 0.0;
        }

        /// <summary>
		/// Returns area of Ceiling interior or exterior surface
		/// </summary>
		/// <param name="options">Use false for exterior side of wall</param>
		public AreaResult GetAreaResult(params object[] options)
        {
            // Same side selection as GetArea.
            bool interior = true;
            if (options.Length > 0 && options[0] != null && options[0] is bool)
            {
                interior = (bool)options[0];
            }

            Vector3 normal = getNormalByInteriorExterior(interior);

            // The result is built from the first matching face; null when no face matches.
            foreach (Poly3Ex poly in this.solidFacePolys)
            {
                if (poly.GetPolygonPlane().Normal.NearEqual(normal))
                {
                    return FormulaCreator.CreateAreaResult(poly);
                }
            }

            return null;
        }

        #endregion

        #region IVolumeProvider

        /// <summary>
		/// Returns volume of Ceiling
		/// </summary>
		public double GetVolume(params object[] options)
        {
            // Solids are built on demand when none exist, then the volumes of all layer solids are
            // summed; a degenerate contour still yields 0.
            if (this.solids == null || this.solids.Count == 0)
            {
                ConstructSolidGeometry();
            }
            double volume = 0.0;
            foreach (Solid solid in this.Solids)
            {
                volume += solid.Volume();
            }
            return volume;
        }

        /// <summary>
		/// Returns volume of Ceiling
		/// </summary>
		public VolumeResult GetVolumeResult(params object[] options)
        {
            // Null when rebuilding still yields no solids; otherwise the first solid is cloned and
            // every other layer solid is merged into it.
            if (this.solids == null || this.solids.Count == 0)
            {
                ConstructSolidGeometry();
            }
            if (this.solids == null || this.solids.Count == 0)
            {
                return null;
            }

            Solid sol = (Solid)this.solids[0].Clone();
            for (int i = 1; i < this.solids.Count; ++i)
            {
                sol = Solid.Merge(sol, this.solids[i]);
            }
            return FormulaCreator.CreateVolumeResult(sol);
        }

        #endregion

        #endregion

        #region Properties

        public Poly2 Contour
        {
            get { return this.contour; }
        }

        /// <summary>
        /// The layout is refitted before the new thickness is stored; a missing layout is skipped.
        /// </summary>
        public double Thickness
        {
            get { return this.CeilingProps.Thickness; }
            set
            {
                if (this.Layout != null)
                {
                    this.Layout.AdjustLayout(value);
                }
                this.CeilingProps.Thickness = value;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.SingleDialogCommon)]
        public BaseCeilingProperties CeilingProps
        {
            // Found by type among the element's property sets; null when no such set is present.
            get { return this.objectProps.GetTypedObject(typeof(BaseCeilingProperties)) as BaseCeilingProperties; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strLayoutProps", AssignablePropertyType.SingleDialogShared)]
        public BaseLayoutProperties Layout
        {
            get { return this.objectProps.GetTypedObject(typeof(BaseLayoutProperties)) as BaseLayoutProperties; }
        }

        public Boolean Automatic
        {
            get { return this.automatic; }
        }

        /// <summary>
        /// Cached prism over the contour, separate from the layer solids.
        /// </summary>
        private Solid clipSolid;
        /// <summary>
		/// Avoid generating CeilingSolid each time
		/// </summary>
		public Solid ClipSolid
        {
            get
            {
                // Built on first access, but still null afterwards when the contour is invalid or
                // has no positive area.
                if (this.clipSolid == null)
                {
                    buildClipSolid();
                }

                return this.clipSolid;
            }
        }

        private void buildClipSolid()
        {
            // Any previous clip solid is disposed on every call before a new one is made.
            if (this.clipSolid != null)
            {
                this.clipSolid.Dispose();
                this.clipSolid = null;
            }

            if (this.contour.IsValid == false)
            {
                return;
            }

            if (this.contour.Area <= 0)
            {
                return;
            }

            this.clipSolid = new Solid();
            // The clip solid rises from the slab origin by Thickness plus 10 units, so it reaches
            // well above the slab. When the contour is invalid or has no positive area, the
            // previous solid is disposed and the field is cleared.
            Vector3 extrusionVector = new Vector3(0, 0, this.Thickness + 10);
            // When the cleaned polygon is invalid, the field keeps the new Solid without a sweep.
            Poly3 NOpenPoly = new Poly3(this.contour, this.transformation.Matrix.Origin.z);
            NOpenPoly.RemoveUnnecessaryPoints();
            if (NOpenPoly.IsValid == false)
            {
                return;
            }
            this.clipSolid.Sweep(NOpenPoly, extrusionVector);
        }

        /// <summary>
        /// Ensures solids exist and fills the face cache only when it is empty, then returns +z for
        /// the interior and -z for the exterior.
        /// </summary>
        private Vector3 getNormalByInteriorExterior(bool interior)
        {
            if (this.solids == null || this.solids.Count == 0)
            {
                ConstructSolidGeometry();
            }

            if (solidFacePolys.Count == 0)
            {
                foreach (Solid solid in this.solids)
                {
                    solidFacePolys.AddRange(solid.FacesPolys());
                }
            }

            if (interior)
            {
                return Vector3.unitZ;
            }

            return Vector3.unitZ.Inverted();
        }

        #endregion

        public override void AfterGroupDissolved()
        {
            // Cleared before the base call, so an automatic ceiling becomes modifiable once its
            // group is dissolved.
            this.automatic = false;
            base.AfterGroupDissolved();
        }
    }
}
