/*
 * Represents a building element whose shape is a CSG tree kept in a SolidSubtractionProperties
 * entry of objectProps, and lets it act on other objects as a mutator. InitObjectDetection builds
 * two detection filters, one for elements and one for plain objects, from the properties' foil
 * lists, type lists and flags. IsObjectInScope, CheckBounds, GetSubtractionSolid and
 * GetSubtractionPlane then use those filters and the tree to pick and cut targets. Move, Rotate,
 * Transform and Reshape keep the element's matrix and the tree root's transformation in step, and
 * ConstructSolidGeometry rebuilds the single solid from the properties. When the root is a plane
 * leaf, the geometry methods edit the plane itself instead of the root transformation. Dialog
 * events reach OnAppliedData, which rebuilds materials and visuals or draws a box around the
 * selected tree node.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.Serialization;

using Brivelin.CyAEC.Elements.SolidConstruction;

using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Hatchures;

using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Base.PageDialog;

using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Util;
using Brivelin.CyMath.Matrix;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;

using Brivelin.CySolid;
using Brivelin.CySolid.Geo;
using Brivelin.CySolid.Csg;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;

using Brivelin.CyVisu.Public;

using Graphics=System.Drawing.Graphics;
using Point=System.Drawing.Point;

namespace Brivelin.CyAEC.Elements
  {
    #region BaseSolidSubtraction

    /// <summary>
    /// Serializable. Besides the base element, the class supplies custom menu tasks, reshaping,
    /// mutation and snapping through the listed interfaces.
    /// </summary>
    [Serializable]
    public class BaseSolidSubtraction : AECElement, ICustomTaskProvider, IReshapeable, IMutatorObject, ISnapable
      {
        #region fields

        /// <summary>
        /// Filter that matches building elements for IsObjectInScope. It stays null until
        /// InitObjectDetection runs, and IsObjectInScope returns false while it is null.
        /// </summary>
        private ObjectDetectionArgs elementDetection;
        /// <summary>
        /// Filter that matches plain objects. InitObjectDetection always creates it together with
        /// elementDetection, so a non-null elementDetection implies this one is set as well.
        /// </summary>
        private ObjectDetectionArgs objectDetection;

        #endregion

        #region constructors

        /// <summary>
        /// Builds the element from a dialog property list. Only entries whose BaseObjectType is
        /// exactly BaseSolidSubtraction are taken; entries for subtypes or other types are skipped.
        /// </summary>
        public BaseSolidSubtraction(Document doc, IList propsList, bool previewObject)
          : base(doc)
          {
            Type objectType = typeof(BaseSolidSubtraction);
            foreach (object props in propsList)
              {
                BaseProperties realProps = props as BaseProperties;
                if( realProps!=null && realProps.BaseObjectType==objectType )
                  {
                    // A preview object shares the caller's property instances. A real object gets
                    // clones, so later edits do not write back into the list.
                    objectProps.Add( previewObject? realProps : (BaseProperties)((CyDialogData)realProps).Clone() );
                  }
              }
            SolidSubtractionProperties sProps = SolidProps;
            if( sProps!=null )
              {
                // Preview and real objects prepare their visualization materials in different ways
                // before both fill the visualizationMaterials list.
                if( previewObject )
                  {
                    sProps.Materials.InstantiateVisuMaterials(true);
                  }
                else
                  {
                    sProps.Materials.CloneOrInstantiateVisuMaterials();
                  }
                // Fills this element's visualizationMaterials from the property materials. It runs
                // only when a SolidSubtractionProperties entry was found.
                sProps.Materials.UpdateVisuMaterials(visualizationMaterials);
              }
          }

        /// <summary>
        /// Builds the element from an existing construction by copying its solid properties. The
        /// copied materials are then discarded and replaced by defaults.
        /// </summary>
        public BaseSolidSubtraction(Document doc, BaseSolidConstruction sourceConstruction)
          : base(doc)
          {
            SolidSubtractionProperties newSolidProps = new SolidSubtractionProperties( sourceConstruction.SolidProps );
            objectProps.Add( newSolidProps );
            newSolidProps.Materials.Clear();
            newSolidProps.CreateDefaultMaterials();
            // Indices are reset before UpdateVisuMaterials, so the new defaults are numbered from
            // scratch as they go into visualizationMaterials.
            newSolidProps.Materials.ResetVisuMaterialIndices();
            newSolidProps.Materials.UpdateVisuMaterials(visualizationMaterials);
          }

        /// <summary>
        /// Copy constructor. It copies no fields of its own, so elementDetection and
        /// objectDetection start null in the copy until InitObjectDetection is called.
        /// </summary>
        public BaseSolidSubtraction(BaseSolidSubtraction source)
          : base(source)
          {
          }

        /// <summary>
        /// Deserialization constructor. OnReconstructReferences later rebuilds the detection
        /// filters and the mutator references.
        /// </summary>
        protected BaseSolidSubtraction(SerializationInfo info, StreamingContext context)
          : base(info,context)
          {
          }

        #endregion

        #region properties

        /// <summary>
        /// First SolidSubtractionProperties entry of objectProps as found by GetTypedObject. The as
        /// cast yields null when no such entry is present.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper),"strCommonProps")]
        public SolidSubtractionProperties SolidProps
          {
            get
              {
                return objectProps.GetTypedObject(typeof(SolidSubtractionProperties)) as SolidSubtractionProperties;
              }
          }

        /// <summary>
        /// Like SolidProps, but also returns null when the tree or its root is missing. Callers may
        /// therefore dereference SolidTree.Root without further checks.
        /// </summary>
        private SolidSubtractionProperties SolidPropsIntern
          {
            get
              {
                SolidSubtractionProperties props = SolidProps;
                if( props==null || props.SolidTree==null || props.SolidTree.Root==null )
                  {
                    return null;
                  }
                return props;
              }
          }

        #endregion

        #region methods

        /// <summary>
        /// Reacts to dialog data being applied. The path taken depends on whether the call came
        /// with dialog event arguments and, if so, on their DialogChangeReason.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
          {
            base.OnAppliedData(eventArgs);

            SolidSubtractionProperties subtractionProps = SolidProps;
            if( subtractionProps==null )
              {
                return;
              }
            // Detection filters are rebuilt on every applied-data event, because the dialog can
            // change the foils, flags and excluded types they are built from.
            InitObjectDetection();
            // For a leaf root, the element's matrix is made equal to the root's transformation.
            // GeometricData and ReshapePlane read transformation.Matrix and therefore see the
            // node's placement.
            if( subtractionProps.SolidTree.Root.IsLeaf )
              {
                transformation.Matrix.CopyValuesFrom(subtractionProps.SolidTree.Root.Transformation);
              }
            // No nested dialog arguments means a full rebuild: materials are renumbered, the solid
            // is rebuilt, a new visualization is made, and any stored selection is drawn again.
            if( eventArgs==null || eventArgs.EventArgs==null )
              {
                // object is completely new (since OnAppliedData() was NOT called by a customizer, but from above!
                visualizationMaterials.Clear();
                subtractionProps.Materials.ResetVisuMaterialIndices();
                subtractionProps.Materials.UpdateVisuMaterials(visualizationMaterials);
                ConstructSolidGeometry();
                visualizationObject = GetVisualizationObject();
                if( subtractionProps.SelectedNode!=null )
                  {
                    DisplaySelection(subtractionProps.SelectedNode);
                  }
              }
            else
              {
                // Only the listed reasons are handled. Any other reason leaves the visualization
                // untouched after the filter rebuild above.
                switch( eventArgs.EventArgs.Reason )
                  {
                    case DialogChangeReason.PageApplied:
                      // -> no action
                      break;
                    // An applying page and changed data only refresh the existing visualization,
                    // without rebuilding the solid.
                    case DialogChangeReason.PageApplying:
                    case DialogChangeReason.DataChanged:
                      UpdateVisualizationObject();
                      break;
                    case DialogChangeReason.PageLoaded:
                      // reset already updated visualization
                      visualizationMaterials.Clear();
                      subtractionProps.Materials.ResetVisuMaterialIndices();
                      subtractionProps.Materials.UpdateVisuMaterials(visualizationMaterials);
                      ConstructSolidGeometry();
                      visualizationObject = GetVisualizationObject();
                      if( subtractionProps.SelectedNode!=null )
                        {
                          DisplaySelection(subtractionProps.SelectedNode);
                        }
                      break;
                    case DialogChangeReason.UserEvent:
                      UpdateVisualizationObject();
                      break;
                    // Data carries the tree node newly picked in the dialog, or null after the as
                    // cast. The old selection lines are cleared before the new box is drawn.
                    case DialogChangeReason.EventHandlerChanged:
                      subtractionProps.SelectedNode = eventArgs.EventArgs.Data as CsgTreeNode;
                      if( visualizationObject==null )
                        {
                          visualizationObject = GetVisualizationObject();
                        }
                      if( visualizationObject!=null )
                        {
                          visualizationObject.Lines3D.Clear();
                        }
                      if( subtractionProps.SelectedNode!=null )
                        {
                          DisplaySelection(subtractionProps.SelectedNode);
                        }
                      break;
                  }
              }
          }

        /// <summary>
        /// Reacts to document events after the base handling. Each event description selects at
        /// most one branch of the if-else chain.
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
          {
            base.UpdateModified(eventArgs);
            if( eventArgs.Description==BaseObjectEventDescription.DropMaterial ||
                eventArgs.Description==BaseObjectEventDescription.FillMaterial )
              {
                // For a dropped or filled material, any Image cached in that material's Tag is
                // disposed and the Tag is cleared.
                BaseObjectEventDroppedMaterial eventData = eventArgs.Data as BaseObjectEventDroppedMaterial;
                if( eventData!=null )
                  {
                    IMaterial material = SolidProps.Materials.FindVisuMaterial(eventData.materialGuid);
                    if( material!=null )
                      {
                        Image bitmap = material.Tag as Image;
                        if( bitmap!=null )
                          {
                            bitmap.Dispose();
                            material.Tag = null;
                          }
                      }
                  }
              }
            else
            if( eventArgs.Description==BaseObjectEventDescription.Transform || 
                eventArgs.Description==BaseObjectEventDescription.Mutate )
              {
                // After a transform or mutation the properties adapt themselves to the event, and
                // the detection filters are rebuilt.
                SolidSubtractionProperties subtractionProps = SolidProps;
                if( subtractionProps!=null )
                  {
                    subtractionProps.AdaptOnMutateTransform(eventArgs);
                  }
                InitObjectDetection();
              }
            else
            if( eventArgs.Description==BaseObjectEventDescription.VisualSubObject || 
                eventArgs.Description==BaseObjectEventDescription.Reload )
              {
                // On reload or a visual sub-object change, the properties adapt and the method
                // returns. With no properties it simply falls through to the end.
                SolidSubtractionProperties subtractionProps = SolidProps;
                if( subtractionProps!=null )
                  {
                    subtractionProps.AdaptOnReload(eventArgs);
                    return;
                  }
              }
            else
            if( eventArgs.Description==BaseObjectEventDescription.Activate || 
                eventArgs.Description==BaseObjectEventDescription.Deactivate || 
                eventArgs.Description==BaseObjectEventDescription.BuildObject || 
                eventArgs.Description==BaseObjectEventDescription.Replace || 
                eventArgs.Description==BaseObjectEventDescription.ChangeName || 
                eventArgs.Description==BaseObjectEventDescription.Insert || 
                eventArgs.Description==BaseObjectEventDescription.ChangeMaterialSelection )
              {
                // Structural events such as activation, naming, insertion or material selection
                // rebuild the detection filters.
                InitObjectDetection();
                // When the element sits on a BFoilShell foil, every listed event except Activate
                // and Deactivate also re-registers the element with AECManager.ChangeElement.
                if( Foil is BFoilShell && 
                    eventArgs.Description!=BaseObjectEventDescription.Activate && 
                    eventArgs.Description!=BaseObjectEventDescription.Deactivate )
                  {
                    AECManager.ChangeElement(this, true, true, false);
                  }
              }
          }
        /// <summary>
        /// Draws the 2D representation with the properties' line settings and no hatch fill. It
        /// draws nothing when no properties exist.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
          {
            SolidSubtractionProperties subtractionProps = SolidProps;
            if( subtractionProps==null )
              {
                return;
              }
            InsertSolid2DRep( viewMan, subtractionProps.LineProps, HatchFillProperties.Empty);
          }
        /// <summary>
        /// For a plane root, the 2D outline is a two-point segment through the plane point, running
        /// along the plane's cut with the view plane. For any other root, the base outline is used.
        /// </summary>
        public override Poly2 GetPoly2D(ViewMan2D viewMan)
          {
            Plane plane = GetSubtractionPlane();
            if( plane!=null )
              {
                Vector3 planePoint = plane.GetPointInPlane();
                // The plane point is offset by the element's translation to place the segment in
                // world coordinates.
                planePoint.Translate(transformation.ExtractTranslate());
                // The plane root is read as a CsgNodeSolid for its width. The segment spans
                // SolidWidth in total, half on each side of the plane point.
                double width = 0.5 * ((CsgNodeSolid)SolidProps.SolidTree.Root).SolidWidth;
                // The direction is plane normal × view normal. Example: normal (1,0,0) and view
                // normal (0,0,1) give (0,-1,0); with SolidWidth 4 the points are planePoint ±2
                // along y.
                Vector3 horDir1 = plane.Normal.CrossProduct(viewMan.ViewPlane.Normal);
                Vector3 horDir2 = horDir1.Inverted();
                Poly3 poly3 = new Poly3(2,false);
                poly3.Points.Add(planePoint + (horDir1*width));
                poly3.Points.Add(planePoint + (horDir2*width));
                // A top view takes the world XY coordinates as they are. Other views first convert
                // the world points into the view's coordinates.
                if( viewMan is ViewManTopView )
                  {
                    return new Poly2(poly3, AxisType.XY);
                  }
                else
                  {
                    return new Poly2( viewMan.WCtoViewManC(poly3), AxisType.XY );
                  }
              }
            return base.GetPoly2D (viewMan);
          }

        /// <summary>
        /// Moves the element through the base first, then brings the CSG data along. A plane root
        /// is moved by changing its plane offset; any other root by translating its transformation.
        /// </summary>
        public override void Move(Vector3 translation, bool createUndoEntry)
          {
            base.Move (translation, createUndoEntry);
            Plane plane = GetSubtractionPlane();
            if( plane!=null )
              {
                Vector3 planePoint = plane.GetPointInPlane();
                planePoint.Translate(translation);
                // Recomputes D = normal · point, so the plane keeps its normal and passes through
                // the moved point. Example: normal (0,0,1), D 2, translation (0,0,3) gives a point
                // at z 5 and D 5.
                plane.D = plane.Normal.DotProduct(planePoint);

                // Afterwards the element's matrix is again a copy of the root node's
                // transformation, so the two stay equal for plane roots.
                transformation.Matrix.CopyValuesFrom(SolidProps.SolidTree.Root.Transformation);
              }
            else
              {
                SolidSubtractionProperties subtractionProps = SolidPropsIntern;
                if( subtractionProps!=null )
                  {
                    // Non-plane roots take the translation into their own transformation, in
                    // addition to whatever the base call did to the element.
                    subtractionProps.SolidTree.Root.Transformation.PostTranslate(translation);
                  }
              }
          }

        /// <summary>
        /// Rotates through the base first. A plane root rotates its normal and re-anchors the
        /// root's translation; any other root gets the rotation appended to its transformation.
        /// </summary>
        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
          {
            base.Rotate (center, axis, angle, createUndoEntry);
            Plane plane = GetSubtractionPlane();
            if( plane!=null )
              {
                Vector3 planePoint = plane.GetPointInPlane();
                // The plane point is brought into world space with the element matrix before the
                // normal changes, so the old anchor position is kept.
                planePoint.Transform(transformation.Matrix);
                // Only the normal's direction turns, about an axis through the origin; the
                // rotation center plays no part in this branch. Normalizing keeps the normal at
                // unit length.
                plane.Normal.Rotate(Vector3.zeroVector, axis, angle);
                plane.Normal.Normalize();
                // The old world anchor is projected onto the rotated plane. The root
                // transformation becomes a pure translation from the plane's own point to that
                // projection.
                Vector3 newPlanePoint = plane.Project(planePoint);
                CsgTreeNode planeNode = SolidProps.SolidTree.Root;
                planeNode.Transformation.InitIdentity();
                planeNode.Transformation.PostTranslate(newPlanePoint - plane.GetPointInPlane());
                // The element matrix copies the new root transformation, and the solid is rebuilt
                // because the plane's orientation changed.
                transformation.Matrix.CopyValuesFrom(planeNode.Transformation);
                ConstructSolidGeometry();
              }
            else
              {
                SolidSubtractionProperties subtractionProps = SolidPropsIntern;
                if( subtractionProps!=null )
                  {
                    // Rotation about the given center and axis, appended after the root's current
                    // transformation.
                    Matrix4 matRotate = Matrix4.Rotation( center, axis, angle );
                    subtractionProps.SolidTree.Root.Transformation.PostConcat(matRotate);
                  }
              }
          }

        /// <summary>
        /// Applies the base transform, then appends the same matrix to the root transformation of
        /// any tree, plane roots included. The plane itself is left as it is.
        /// </summary>
        public override void Transform(Matrix4 matrix, bool createUndoEntry)
          {
            base.Transform (matrix, createUndoEntry);
            SolidSubtractionProperties subtractionProps = SolidPropsIntern;
            if( subtractionProps!=null )
              {
                subtractionProps.SolidTree.Root.Transformation.PostConcat(matrix);
              }
          }

        /// <summary>
        /// Applies a reshape to a leaf root only. A rectangle reshape resizes box-like nodes; a
        /// polygon reshape replaces the profile or path of extrusion, rotation and sweep nodes.
        /// </summary>
        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
          {
            base.Reshape (reshapeData, createUndoEntry);
            SolidSubtractionProperties subtractionProps = SolidPropsIntern;
            if( subtractionProps==null )
              {
                return;
              }
            if( reshapeData==null || reshapeData.oldGeo==null || reshapeData.newGeo==null )
              {
                return;
              }
            if( !subtractionProps.SolidTree.Root.IsLeaf )
              {
                return;
              }
            Rect3 oldRect3 = reshapeData.oldGeo as Rect3;
            Rect3 newRect3 = reshapeData.newGeo as Rect3;
            CsgNodeSolid solidNode = subtractionProps.SolidTree.Root as CsgNodeSolid;
            // Rectangle case: width and depth come from the new rectangle, and the shift of its
            // center is applied through Move without an undo entry. Example: new rectangle 6×4
            // centered at (1,2,0), old one centered at the origin: SolidWidth 6, SolidDepth 4,
            // Move by (1,2,0).
            if( oldRect3!=null && newRect3!=null && solidNode!=null )
              {
                Vector3 centerOldRect = oldRect3.GetCenter();
                Vector3 centerNewRect = newRect3.GetCenter();
                solidNode.SolidWidth = newRect3.Width;
                solidNode.SolidDepth = newRect3.Height;
                Move( centerNewRect-centerOldRect, false );
                ConstructSolidGeometry();
                return;
              }
            
            Poly3 oldPoly3 = reshapeData.oldGeo as Poly3;
            Poly3 newPoly3 = reshapeData.newGeo as Poly3;
            if( oldPoly3!=null && newPoly3!=null )
              {
                // The passed polygon is transformed in place into the element's local coordinates
                // with the inverse of the element matrix, since the nodes store local geometry.
                newPoly3.Transform( transformation.Matrix.Inverse() );

                CsgNodeSweep sweepNode = subtractionProps.SolidTree.Root as CsgNodeSweep;
                if( sweepNode!=null )
                  {
                    sweepNode.Path.CopyValuesFrom(newPoly3);
                  }

                // Extrusion and rotation nodes keep a 2D profile, so the local polygon is reduced
                // to its XY coordinates.
                Poly2 newPoly2 = new Poly2(newPoly3, AxisType.XY);
                CsgNodeExtrusion extrusionNode = subtractionProps.SolidTree.Root as CsgNodeExtrusion;
                if( extrusionNode!=null )
                  {
                    extrusionNode.Poly.CopyValuesFrom(newPoly2);
                  }
                CsgNodeRotation rotationNode = subtractionProps.SolidTree.Root as CsgNodeRotation;
                if( rotationNode!=null )
                  {
                    rotationNode.Poly.CopyValuesFrom(newPoly2);
                  }

                ConstructSolidGeometry();
                return;
              }
          }
        /// <summary>
        /// Every kind of modification is allowed for this element.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
          {
            return true;
          }

        /// <summary>
        /// Rotations pivot on the world-space plane point for a plane root. Otherwise they pivot on
        /// the bottom center of the solids' bounds; other modifications use the base origin.
        /// </summary>
        public override Vector3 GetMutationOrigin(Modifications modification)
          {
            Vector3 mutOrigin;
            if( FlagSet.AnyFlagsSet(modification, Modifications.AnyRotation))
              {
                Plane plane = GetSubtractionPlane();
                if( plane!=null )
                  {
                    mutOrigin = plane.GetPointInPlane();
                    mutOrigin.Translate(transformation.ExtractTranslate());
                  }
                else
                  {
                    IBounds bounds = solids.GetBounds();
                    // The pivot keeps the sphere center's x and y but drops to the lowest z.
                    // Example: a sphere center of (1,2,3) with BoxMin.z 0 gives (1,2,0).
                    mutOrigin = new Vector3(bounds.SphereCenter);
                    mutOrigin.z = bounds.BoxMin.z;
                  }
              }
            else
              {
                mutOrigin = base.GetMutationOrigin(modification);
              }
            return mutOrigin;
          }

        /// <summary>
        /// Gives a line constraint only for rotations of a plane root. Everything else uses the
        /// base constraint.
        /// </summary>
        public override ToolConstraint GetMutationConstraint( Tool tool, Modifications modification)
          {
            if( FlagSet.AnyFlagsSet(modification, Modifications.AnyRotation))
              {
                Plane plane = GetSubtractionPlane();
                if( plane==null )
                  {
                    return base.GetMutationConstraint (tool, modification);
                  }
                Vector3 p1 = plane.GetPointInPlane();
                p1.Translate(transformation.ExtractTranslate());
                // The second point lies one normal length from the first, so rotation is
                // constrained to a line through the plane point in the normal direction.
                Vector3 p2 = p1 + plane.Normal;
                Line3 line = new Line3(p1,p2);
                return new ToolConstraintLine(line, true);
              }
            else
              {
                return base.GetMutationConstraint(tool,modification);
              }
          }

        /// <summary>
        /// A clone gets a fresh objectGuid, so it is a separate object in the document.
        /// </summary>
        public override object Clone()
          {
            BaseSolidSubtraction cloned = new BaseSolidSubtraction(this);
            cloned.objectGuid = Guid.NewGuid();
            return cloned;
          }

        /// <summary>
        /// An undo copy keeps the same objectGuid, unlike Clone.
        /// </summary>
        public override object CloneUndo()
          {
            return new BaseSolidSubtraction(this);
          }

        /// <summary>
        /// Singular, plural and genitive names come from resources. Any other case is left to the
        /// base.
        /// </summary>
        public override string GetTypeName(TypeNameCase nameCase)
          {
            switch( nameCase )
              {
                case TypeNameCase.Singular:
                  return ResourceHelper.GetString("strSolidSubtractionSingular");
                case TypeNameCase.Plural:
                  return ResourceHelper.GetString("strSolidSubtractionPlural");
                case TypeNameCase.Genitive:
                  return ResourceHelper.GetString("strSolidSubtractionGenitive");
                default:
                  return base.GetTypeName (nameCase);
              }
          }

        
        /// <summary>
        /// Returns null for null arguments. Otherwise it adds the pages and sets the dialog's
        /// preview event handling to Custom.
        /// </summary>
        public override IList PreparePageDialog(CyDialogPageArgs args)
          {
            if (args == null)
              {
                return null;
              }
            IList result = AddDialogPages( args );
            args.PageDialog.PreviewEventHandling = PageEventHandlingType.Custom;
            return result;
          }

        /// <summary>
        /// Returns the cached scene node, creating it when none exists. Creation rebuilds the solid
        /// first if the root lacks SolidInfo.
        /// </summary>
        public override ISceneNode GetVisualizationObject()
          {
            // Records whether this call is the one that creates the node. Only then is
            // UpdateVisualizationObject run, after the node is cached.
            bool bSelfCreatingVisu = visualizationObject==null;
            SolidSubtractionProperties solidProps = SolidProps;
            if( solidProps==null )
              {
                return null;
              }
          
            if( solidProps.SolidTree.Root.SolidInfo==null )
              {
                // ensure initialization for tree data, e.g. after undo/redo
                ConstructSolidGeometry();
              }
            if( visualizationObject==null && 
                solidProps.SolidTree.Root.SolidInfo!=null )
              {
                // The group node carries the element's guid and holds the tree's visualization
                // built with the element's materials. It is marked selectable and locked against
                // disposal.
                IGroupNode groupNode = SceneManager.CreateGroupNode();
                groupNode.GUID = ObjectGuid;
                ISceneNode treeNode = solidProps.SolidTree.Root.SolidInfo.GetVisualizationObject(VisualizationMaterials);
                groupNode.AddChild(treeNode);
                groupNode.Selectable = true;
                groupNode.LockDispose=true;
                visualizationObject = groupNode;
              }
            // The node is captured before the update, and that captured reference is returned. The
            // result is null when no node existed and SolidInfo stayed null.
            ISceneNode visuObject = visualizationObject;
            if( bSelfCreatingVisu )
              {
                UpdateVisualizationObject();
              }
            return visuObject;
          }

        /// <summary>
        /// Rebuilds the geometry from scratch. It disposes the visualization, clears the solids and
        /// face polygons, then adds the one solid from CreateSolid; with no properties or no solid,
        /// the solids stay empty.
        /// </summary>
        public override void ConstructSolidGeometry()
          {
            DisposeVisualizationObject(false);
            ClearSolidGeometry();
            solidFacePolys.Clear();
            SolidSubtractionProperties props = SolidProps;
            if( props==null )
              {
                return;
              }
            Solid solid = props.CreateSolid();
            if( solid==null )
              {
                return;
              }
            solids.Add(solid);
          }

        /// <summary>
        /// After loading, rebuilds the detection filters and registers this element's mutator
        /// references.
        /// </summary>
        public override void OnReconstructReferences()
          {
            base.OnReconstructReferences();
            InitObjectDetection();
            Mutation.AddMutatorReferences(this);
          }
        public override void OnReconstructSolidGeometry()
          {
            base.OnReconstructSolidGeometry();
            ConstructSolidGeometry();
          }

        /// <summary>
        /// Adds twelve offsets from the bottom-center pivot to the four corners at the bottom, at
        /// SphereCenter.z, and at the top of the bounds. It always returns true.
        /// </summary>
        public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
          {
            IBounds bounds = solids.GetBounds();
            // Example: bounds (0,0,0)–(2,2,4) with sphere center (1,1,2) give pivot (1,1,0). The
            // first offset is then (1,1,0) and the fifth is (1,1,-2).
            Vector3 pPivot = new Vector3( bounds.SphereCenter );
            pPivot.z = bounds.BoxMin.z;
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMin.x, bounds.BoxMin.y, bounds.BoxMin.z) );
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMax.x, bounds.BoxMin.y, bounds.BoxMin.z) );
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMax.x, bounds.BoxMax.y, bounds.BoxMin.z) );
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMin.x, bounds.BoxMax.y, bounds.BoxMin.z) );
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMin.x, bounds.BoxMin.y, bounds.SphereCenter.z) );
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMax.x, bounds.BoxMin.y, bounds.SphereCenter.z) );
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMax.x, bounds.BoxMax.y, bounds.SphereCenter.z) );
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMin.x, bounds.BoxMax.y, bounds.SphereCenter.z) );
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMin.x, bounds.BoxMin.y, bounds.BoxMax.z) );
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMax.x, bounds.BoxMin.y, bounds.BoxMax.z) );
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMax.x, bounds.BoxMax.y, bounds.BoxMax.z) );
            toggleOffsets.Add( pPivot - new Vector3(bounds.BoxMin.x, bounds.BoxMax.y, bounds.BoxMax.z) );
            return true;
          }
    
        public override bool IsHandledByAECManagerIntersection()
          {
            return true;
          }


        #endregion

        #region implementation of ICustomTaskProvider

        /// <summary>
        /// A null list throws. For a plane leaf or a sweep leaf, one invert-direction task is added
        /// with the matching handler; the method returns true in every non-throwing case.
        /// </summary>
        public bool AddCustomTasks(CustomTaskList customTasks)
          {
            if( customTasks==null )
              {
                throw new BaseArgumentNullException("customTasks");
              }
            SolidSubtractionProperties subtractionProps = SolidPropsIntern;
            if( subtractionProps!=null )
              {
                if( subtractionProps.SolidTree.Root.IsLeaf )
                  {
                    if( subtractionProps.SolidTree.Root is CsgNodePlane )
                      {
                        customTasks.Add( new CustomTask(ResourceHelper.GetString("mnuInvertPolyDirection"),
                                                                new EventHandler(invertSolidPlaneDir), Shortcut.None));
                      }
                    if( subtractionProps.SolidTree.Root is CsgNodeSweep )
                      {
                        customTasks.Add( new CustomTask(ResourceHelper.GetString("mnuInvertPolyDirection"),
                                                                new EventHandler(invertSolidSweepDir), Shortcut.None));
                      }
                  }
              }
            return true;
          }

        #endregion

        #region implementation of IReshapeable

        /// <summary>
        /// Extrusion, rotation and sweep leaves are always reshapeable. Other leaves are
        /// reshapeable only when the modification has every bit of NONE | KEYMOD_ALT set; composite
        /// trees never are.
        /// </summary>
        public bool IsModifiableBy(ReshapeModifications modification)
          {
            SolidSubtractionProperties subtractionProps = SolidPropsIntern;
            if( subtractionProps==null )
              {
                return false;
              }
            if( !subtractionProps.SolidTree.Root.IsLeaf )
              {
                return false;
              }
            if( subtractionProps.SolidTree.Root is CsgNodeExtrusion || 
                subtractionProps.SolidTree.Root is CsgNodeRotation || 
                subtractionProps.SolidTree.Root is CsgNodeSweep )
              {
                return true;
              }
            if( ((int)modification & ((int)ReshapeModifications.NONE | (int)ReshapeModifications.KEYMOD_ALT)) == ((int)ReshapeModifications.NONE | (int)ReshapeModifications.KEYMOD_ALT) ) // 2
              {
                return true;
              }
            return false;
          }

        /// <summary>
        /// Returns a world-space copy of the leaf's reshape geometry, or null for composite trees
        /// and unknown node types.
        /// </summary>
        public IGeo3D GeometricData
          {
            get
              {
                SolidSubtractionProperties subtractionProps = SolidPropsIntern;
                if( subtractionProps==null )
                  {
                    return null;
                  }
                if( !subtractionProps.SolidTree.Root.IsLeaf )
                  {
                    return null;
                  }
                CsgNodeSweep sweepNode = subtractionProps.SolidTree.Root as CsgNodeSweep; 
                if( sweepNode!=null )
                  {
                    // The sweep path is cloned before transforming, so the node's own path stays
                    // in local coordinates.
                    IGeo3D geo = (IGeo3D)((ICloneable)sweepNode.Path).Clone();
                    geo.Transform( transformation.Matrix );
                    return geo;
                  }
                CsgNodeExtrusion extrusionNode = subtractionProps.SolidTree.Root as CsgNodeExtrusion; 
                if( extrusionNode!=null )
                  {
                    Poly3 poly3 = new Poly3(extrusionNode.Poly);
                    poly3.Transform( transformation.Matrix );
                    return poly3;
                  }
                CsgNodeRotation rotationNode = subtractionProps.SolidTree.Root as CsgNodeRotation; 
                if( rotationNode!=null )
                  {
                    Poly3 poly3 = new Poly3(rotationNode.Poly);
                    poly3.Transform( transformation.Matrix );
                    return poly3;
                  }
                // The plane test comes before the generic CsgNodeSolid test, so any node matching
                // both casts takes the plane branch.
                CsgNodePlane planeNode = subtractionProps.SolidTree.Root as CsgNodePlane; 
                if( planeNode!=null )
                  {
                    // A width × depth rectangle centered on the local origin. It is carried into
                    // the plane by inverting the plane's inverse matrix, then into world space.
                    // Example: width 4, depth 2 starts at (-2,-1).
                    Rect3 r3 = new Rect3(-0.5*planeNode.SolidWidth, -0.5*planeNode.SolidDepth, 0.0, 
                                          planeNode.SolidWidth, planeNode.SolidDepth );
                    Matrix4 mInv = planeNode.Plane.CreateInverseMatrix();
                    r3.Transform( mInv.Inverse() );
                    r3.Transform( transformation.Matrix );
                    return r3;
                  }
                CsgNodeSolid solidNode = subtractionProps.SolidTree.Root as CsgNodeSolid;
                if( solidNode!=null )
                  {
                    // Box-like leaves use the same centered rectangle in the local XY plane, moved
                    // by the element matrix only.
                    Rect3 r3 = new Rect3(-0.5*solidNode.SolidWidth, -0.5*solidNode.SolidDepth, 0.0, 
                                          solidNode.SolidWidth, solidNode.SolidDepth );
                    r3.Transform( transformation.Matrix );
                    return r3;
                  }
                return null;
              }
          }
        /// <summary>
        /// Returns in world coordinate system
        /// </summary>
        public Plane ReshapePlane
          {
            get
              {
                SolidSubtractionProperties subtractionProps = SolidPropsIntern;
                if( subtractionProps==null )
                  {
                    return null;
                  }
                if( !subtractionProps.SolidTree.Root.IsLeaf )
                  {
                    return null;
                  }
                if( subtractionProps.SolidTree.Root is CsgNodeSweep )
                  {
                    return null;
                  }
                CsgNodeExtrusion extrusionNode = subtractionProps.SolidTree.Root as CsgNodeExtrusion; 
                if( extrusionNode!=null )
                  {
                    Poly3 poly3 = new Poly3(extrusionNode.Poly );
                    poly3.Transform( transformation.Matrix );
                    return poly3.GetPolygonPlane();
                  }
                CsgNodeRotation rotationNode = subtractionProps.SolidTree.Root as CsgNodeRotation; 
                if( rotationNode!=null )
                  {
                    Poly3 poly3 = new Poly3(rotationNode.Poly);
                    poly3.Transform( transformation.Matrix );
                    return poly3.GetPolygonPlane();
                  }
                CsgNodePlane planeNode = subtractionProps.SolidTree.Root as CsgNodePlane;
                if( planeNode!=null )
                  {
                    return planeNode.Plane;
                  }
                Vector3 scale = new Vector3();
                Vector3 translate = new Vector3();
                Vector3 rotation = new Vector3();
                Vector3 pivot = new Vector3();
                // For other leaves the plane comes from the element matrix. It is the XY plane
                // when there is no rotation; otherwise unit z is rotated by the x, y and z angles
                // in that order, and the plane passes through the translation.
                Matrix4.Decompose( transformation.Matrix, scale, translate, rotation, pivot);
                if( rotation.NearEqual(Vector3.zeroVector) )
                  {
                    return Plane.planeXY;
                  }
                Vector3 normalDir = new Vector3(Vector3.unitZ);
                if( !Util.NearZero(rotation.x) )
                  {
                    normalDir.Rotate( Vector3.zeroVector, Vector3.unitX, rotation.x );
                  }
                if( !Util.NearZero(rotation.y) )
                  {
                    normalDir.Rotate( Vector3.zeroVector, Vector3.unitY, rotation.y );
                  }
                if( !Util.NearZero(rotation.z) )
                  {
                    normalDir.Rotate( Vector3.zeroVector, Vector3.unitZ, rotation.z );
                  }
                return new Plane( normalDir, translate );
              }
          }
        /// <summary>
        /// Numeric reshaping is not offered.
        /// </summary>
        public bool IsReshapeableNumeric
          {
            get
              {
                return false;
              }
          }
        /// <summary>
        /// Reshaping is always limited to template views, and the setter ignores any value.
        /// </summary>
        public AllowedReshapeViews AllowedViews
          {
            get
              {
                return AllowedReshapeViews.Template;
              }
            set {}
          }

        #endregion

        #region implementation of IMutatorObject

        /// <summary>
        /// Decides whether a target is cut by this element. A target from another document throws;
        /// a missing foil, missing properties, a non-BaseObject target or both subtraction flags
        /// off give false.
        /// </summary>
        public bool IsObjectInScope(IMutatorTarget mutatorTarget)
          {
            if( mutatorTarget == null || mutatorTarget.Foil == null )
              {
                return false;
              }
            if( mutatorTarget.Document!=this.objectDocument )
              {
                throw new BaseArgumentException( "Handling objects from different documents!", "baseObject" );
              }
            SolidSubtractionProperties subtractionProps = SolidProps;
            if( subtractionProps==null )
              {
                return false;
              }
            BaseObject baseObject = mutatorTarget as BaseObject;
            if( baseObject==null )
              {
                return false;
              }
            if( elementDetection==null || (!subtractionProps.ObjectSubtraction && (!subtractionProps.ElementSubtraction)) )
              {
                return false;
              }
            // Cases: elements only → elementDetection decides; objects only → objectDetection
            // decides; both flags on → a match in either filter is enough.
            if( !subtractionProps.ObjectSubtraction )
              {
                return elementDetection.Matches(baseObject);
              }
            if( !subtractionProps.ElementSubtraction )
              {
                return objectDetection.Matches(baseObject);
              }
            return elementDetection.Matches(baseObject) || objectDetection.Matches(baseObject);
          }

        /// <summary>
        /// Classifies target bounds against the cutter. A plane root tests the box corners against
        /// the plane; other roots compare with the solids' bounds. Empty bounds on either side
        /// count as Exterior.
        /// </summary>
        public BoundsIntersectionType CheckBounds(IBounds targetBounds)
          {
            if( targetBounds==null || targetBounds.Empty )
              {
                return BoundsIntersectionType.Exterior;
              }
            Plane plane = GetSubtractionPlane();
            if( plane!=null )
              {
                Vector3 boundsMin = targetBounds.BoxMin;
                Vector3 boundsMax = targetBounds.BoxMax;
                if( plane.EnclosesBounds( boundsMin, boundsMax  ) )
                  {
                    return BoundsIntersectionType.Enclosing;
                  }
                if( plane.IntersectsBounds( boundsMin, boundsMax ) )
                  {
                    return BoundsIntersectionType.Intersection;
                  }
                return BoundsIntersectionType.Exterior;
              }

            IBounds solidBounds = solids.GetBounds();
            if( solidBounds==null || solidBounds.Empty )
              {
                return BoundsIntersectionType.Exterior;
              }
            if( solidBounds.EnclosesBounds(targetBounds) )
              {
                return BoundsIntersectionType.Enclosing;
              }
            if( solidBounds.IntersectsBounds(targetBounds) )
              {
                return BoundsIntersectionType.Intersection;
              }
            return BoundsIntersectionType.Exterior;
          }


        /// <summary>
        /// Returns the root's computed solid, or null for a plane leaf. A plane cuts through
        /// GetSubtractionPlane instead.
        /// </summary>
        public Solid GetSubtractionSolid()
          {
            SolidSubtractionProperties subtractionProps = SolidProps;
            if( subtractionProps==null || subtractionProps.SolidTree==null )
              {
                return null;
              }
            if( subtractionProps.SolidTree.Root.IsLeaf )
              {
                if( subtractionProps.SolidTree.Root is CsgNodePlane )
                  {
                    return null;
                  }
              }
            return subtractionProps.SolidTree.Root.ComputeSolid(null);
          }

        /// <summary>
        /// Returns the plane of a plane leaf, else null. Move and Rotate edit the returned plane
        /// directly.
        /// </summary>
        public Plane GetSubtractionPlane()
          {
            SolidSubtractionProperties subtractionProps = SolidProps;
            if( subtractionProps==null || subtractionProps.SolidTree==null )
              {
                return null;
              }
            if( subtractionProps.SolidTree.Root.IsLeaf )
              {
                CsgNodePlane planeNode = subtractionProps.SolidTree.Root as CsgNodePlane; 
                if( planeNode!=null )
                  {
                    return planeNode.Plane;
                  }
              }
            return null;
          }

        #endregion

        #region helper methods

        /// <summary>
        /// Recreates the visualization materials for this Subtraction object.
        /// </summary>
        public void CreateVisuMaterials()
          {
            SolidSubtractionProperties subtractionProps = SolidProps;
            if( subtractionProps==null )
              {
                return;
              }
            visualizationMaterials.Clear();
            subtractionProps.Materials.CloneOrInstantiateVisuMaterials();
            subtractionProps.Materials.ResetVisuMaterialIndices();
            subtractionProps.Materials.UpdateVisuMaterials(visualizationMaterials);
          }

        /// <summary>
        /// Menu handler that flips the plane. The negated normal together with the negated D
        /// describes the same points with the other side chosen. Example: normal (0,0,1), D 3
        /// becomes (0,0,-1), D -3, still z = 3.
        /// </summary>
        private void invertSolidPlaneDir(object sender, EventArgs e)
          {
            SolidSubtractionProperties subtractionProps = SolidPropsIntern;
            if( subtractionProps==null )
              {
                return;
              }
            if( !subtractionProps.SolidTree.Root.IsLeaf )
              {
                return;
              }
            CsgNodePlane planeNode = subtractionProps.SolidTree.Root as CsgNodePlane; 
            if( planeNode!=null )
              {
                // The change sits between InitializeUpdate and FinalizeUpdate, and the flag from
                // the first call is passed to the second.
                bool bReplaced = InitializeUpdate();
                planeNode.Plane.Normal.Invert();
                planeNode.Plane.D = -planeNode.Plane.D;
                ConstructSolidGeometry();
                FinalizeUpdate( bReplaced );
              }
          }

        /// <summary>
        /// Menu handler that reverses the point order of a sweep path. It acts only when the path
        /// is a Poly3, and the solid is rebuilt inside the same update bracket.
        /// </summary>
        private void invertSolidSweepDir(object sender, EventArgs e)
          {
            SolidSubtractionProperties subtractionProps = SolidPropsIntern;
            if( subtractionProps==null )
              {
                return;
              }
            if( !subtractionProps.SolidTree.Root.IsLeaf )
              {
                return;
              }
            CsgNodeSweep sweepNode = subtractionProps.SolidTree.Root as CsgNodeSweep; 
            if( sweepNode!=null )
              {
                Poly3 p3 = sweepNode.Path as Poly3;
                if( p3!=null )
                  {
                    bool bReplaced = InitializeUpdate();
                    p3.Revert();
                    ConstructSolidGeometry();
                    FinalizeUpdate( bReplaced );
                  }
              }
          }

        /// <summary>
        /// Creates both filters or resets them, then fills them from the properties. With no
        /// properties, both stay empty after the reset.
        /// </summary>
        private void InitObjectDetection()
          {
            if( elementDetection==null )
              {
                elementDetection = new ObjectDetectionArgs();
              }
            else
              {
                elementDetection.Reset();
              }
            if( objectDetection==null )
              {
                objectDetection = new ObjectDetectionArgs();
              }
            else
              {
                objectDetection.Reset();
              }
            SolidSubtractionProperties subtractionProps = SolidProps;
            if( subtractionProps==null )
              {
                return;
              }

            // Element foils are always included. When element subtraction is off, every
            // subtraction element type is ignored by both filters instead of being included.
            elementDetection.IncludeFoils.AddRange( subtractionProps.ElementFoils );
            if( subtractionProps.ElementSubtraction )
              {
                AECManager.SubtractionElements.FillTypeList( elementDetection.IncludeTypes );
                elementDetection.IgnoreTypes.AddRange( subtractionProps.ExcludedElementTypes );
              }
            else
              {
                AECManager.SubtractionElements.FillTypeList( elementDetection.IgnoreTypes );
                AECManager.SubtractionElements.FillTypeList( objectDetection.IgnoreTypes );
              }

            // The object filter works the same way. Object types go to both ignore lists when
            // object subtraction is off, so a disabled category never matches either filter.
            objectDetection.IncludeFoils.AddRange( subtractionProps.ObjectFoils );
            if( subtractionProps.ObjectSubtraction )
              {
                AECManager.SubtractionObjects.FillTypeList( objectDetection.IncludeTypes );
                objectDetection.IgnoreTypes.AddRange( subtractionProps.ExcludedObjectTypes );
              }
            else
              {
                AECManager.SubtractionObjects.FillTypeList( objectDetection.IgnoreTypes );
                AECManager.SubtractionObjects.FillTypeList( elementDetection.IgnoreTypes );
              }
          }

		    /// <summary>
		    /// Draws the twelve edges of the node's bounding box as selection lines. It does
		    /// nothing for a null node, missing SolidInfo or empty bounds.
		    /// </summary>
		    private void DisplaySelection( CsgTreeNode node )
          {
            if( node==null )
              {
                return;
              }
            if( visualizationObject==null )
              {
                visualizationObject = GetVisualizationObject();
              }
            CsgSolidInfo solidInfo = node.SolidInfo;
            if( solidInfo==null || solidInfo.Bounds.Empty )
              {
                return;
              }
            // p1–p4 are the top corners at BoxMax.z and p5–p8 the bottom corners. The calls below
            // draw the top ring, the bottom ring, then the four verticals.
            Vector3 p1 = new Vector3( solidInfo.Bounds.BoxMin.x, solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMax.z );
            Vector3 p2 = new Vector3( solidInfo.Bounds.BoxMin.x, solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMax.z );
            Vector3 p3 = new Vector3( solidInfo.Bounds.BoxMax.x, solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMax.z );
            Vector3 p4 = new Vector3( solidInfo.Bounds.BoxMax.x, solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMax.z );
            Vector3 p5 = new Vector3( solidInfo.Bounds.BoxMin.x, solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMin.z );
            Vector3 p6 = new Vector3( solidInfo.Bounds.BoxMin.x, solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMin.z );
            Vector3 p7 = new Vector3( solidInfo.Bounds.BoxMax.x, solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMin.z );
            Vector3 p8 = new Vector3( solidInfo.Bounds.BoxMax.x, solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMin.z );
            AddSelectionLine(p1,p2);
            AddSelectionLine(p2,p3);
            AddSelectionLine(p3,p4);
            AddSelectionLine(p4,p1);
            AddSelectionLine(p5,p6);
            AddSelectionLine(p6,p7);
            AddSelectionLine(p7,p8);
            AddSelectionLine(p8,p5);
            AddSelectionLine(p5,p1);
            AddSelectionLine(p6,p2);
            AddSelectionLine(p7,p3);
            AddSelectionLine(p8,p4);
          }

        /// <summary>
        /// Copies both points into a new colored line parented to the visualization node. It is a
        /// no-op when there is no node or a point is null.
        /// </summary>
        private void AddSelectionLine( Vector3 p1, Vector3 p2 )
          {
            if( (visualizationObject==null) || (p1==null) || (p2==null))
              {
                return;
              }
            ColoredLine3 selectionLine = new ColoredLine3();
            selectionLine.Line.p1.CopyValuesFrom(p1);
            selectionLine.Line.p2.CopyValuesFrom(p2);
            selectionLine.ParentNode = visualizationObject;
            visualizationObject.Lines3D.Add(selectionLine);
          }

        #endregion

        #region implementation of ISnapable

        /// <summary>
        /// Snapping against any other snappable object is accepted.
        /// </summary>
        public bool CheckValid(ISnapable otherSnabObject)
          {
            return true;
          }
        public virtual SnapOptions SnapOptions
          {
            get
              {
                return SnapOptions.None;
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
        /// Only 2D views get snap geometry: the bounding box of the 2D outline, turned into a
        /// polygon and lifted to a Poly3.
        /// </summary>
        public IGeo3D GetSnapGeo(ViewMan viewMan)
          {
            ViewMan2D view2d = viewMan as ViewMan2D;
            if (view2d == null)
              {
                return null;
              }
            return new Poly3(new Poly2(GetPoly2D(view2d)).GetBBox().CreatePolygon());
          }
        public List<Type> IncludeSnapTypes
          {
            get
              {
                return null;
              }
          }
        public bool IgnoreSnapRadius
          {
            get
              {
                return false;
              }
          }

        #endregion
      }
    #endregion
  }
