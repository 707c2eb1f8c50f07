/*
 * Provides the shared behavior of partial roof elements: it finds their roof property objects,
 * rebuilds solid geometry and the visualization scene node when dialog data is applied, and pushes
 * materials and texture settings down the scene node tree. A roof rebuild goes upward first,
 * through the parent roof shape or its merge group, and only then rebuilds this element's own
 * solid. Move, rotate and transform defer to the base class but log and swallow any exception.
 * Mirroring does nothing, and IsMutableBy refuses every modification. Drawing in 2D and 3D is
 * skipped until solids and face polygons exist.
 */
namespace FenviVan.MelvaTix.Elements.Roof
{
    using System;
    using System.Runtime.Serialization;

    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Elements.Roof;

    using Torvolio.CyCore;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Drawing;
    using Torvolio.CyCore.Hatchures;
    using Torvolio.CyMath;
    using Torvolio.PrilaZo;
    using Torvolio.CyVisu.Public;

    using FenviVan.MelvaTix.Elements.Beams;
    using FenviVan.MelvaTix.Elements.Common;

    /// <summary>
    /// Base class for partial roof elements.
    /// </summary>
    [Serializable()]
    public abstract class AECRoofPartialElement : AECElement, IAECTreeElement, ISerializable
    {
        #region Public properties

        /// <summary>
        /// Scans objectProps and returns the first entry that is an AECRoofPartialProperties, or
        /// null when there is none; later matches are ignored.
        /// </summary>
        public AECRoofPartialProperties BaseProps
        {
            get
            {
                foreach (BaseProperties props in this.objectProps)
                {
                    AECRoofPartialProperties roofProps = props as AECRoofPartialProperties;
                    if (roofProps != null) return roofProps;
                }
                return null;
            }
        }

        /// <summary>
        /// Unlike BaseProps, this scans the Properties collection and returns the first
        /// AECProperties found, or null.
        /// </summary>
        public AECProperties GetAECProperties
        {
            get
            {
                foreach (BaseProperties props in this.Properties)
                {
                    AECProperties aecProps = props as AECProperties;
                    if (aecProps != null) return aecProps;
                }
                return null;
            }
        }

        #endregion 

        #region Construction

        public AECRoofPartialElement(Document doc) : base(doc) { }
        /// <summary>
        /// Copy constructor.
        /// </summary>
        public AECRoofPartialElement(AECRoofPartialElement src) : base(src) { }
        /// <summary>
        /// Constructor for serialization.
        /// </summary>
        public AECRoofPartialElement(SerializationInfo info, StreamingContext context) : base(info, context) { }

        #endregion

        public FenviVan.MelvaTix.Tools.ToolMulti3D multiTool3D;

        public abstract override object Clone();
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }
        public abstract override object CloneUndo();

        /// <summary>
        /// Check if modification can be applied to this element
        /// </summary>
        /// <param name="modification">Modification</param>
        /// <returns>True, if the modification is allowed, false otherwise</returns>
        public override bool IsMutableBy(Modifications modification)
        {
            // Refuses every modification kind, whatever is passed in.
            return false;
        }


        /// <summary>
        /// Execute some extra operations when data is applied to the element.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            // The material refresh runs before any geometry rebuild, and only when the roof
            // properties exist and hold at least one material.
            AECProperties props = this.BaseProps;
            if (props != null && props.Materials.Count > 0)
            {
                this.BaseProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
            }

            // When there are no inner dialog arguments, the change is handled like Apply, so a
            // call with null arguments rebuilds fully.
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                this.ConstructSolidGeometry();
                this.visualizationObject = this.CreateVisualizationObject();
            }
            else
            {
                switch (eventArgs.EventArgs.Reason)
                {
                    case DialogChangeReason.Apply:
                        this.ConstructSolidGeometry();
                        this.visualizationObject = this.CreateVisualizationObject();
                        break;
                    // ReApply keeps the existing solid and scene node and only re-applies
                    // materials and texture settings to them. Any other reason adds nothing beyond
                    // the material refresh above.
                    case DialogChangeReason.ReApply:
                        this.UpdateVisuObject();
                        break;

                    default:
                        break;
                }
            }
        }


        /// <summary>
        /// After the base class rebuilds references, this refreshes the visualization materials
        /// from the AECProperties. Any exception is logged by its stack trace only and is not
        /// rethrown.
        /// </summary>
        public override void OnReconstructReferences()
        {
            try
            {
                base.OnReconstructReferences();

                AECProperties aecProps = this.GetAECProperties;
                if (aecProps != null)
                {
                    aecProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }
        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
        }

        #region Transformation

        /// <summary>
        /// Move the element.
        /// </summary>
        /// <param name="translation">Translation vector</param>	
        /// <param name="createUndoEntry">True, if an undo entry should be created for this operation</param>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            // Exceptions from the base move are logged and swallowed, so a failed move never
            // reaches the caller.
            try
            {
                base.Move(translation, createUndoEntry);
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Rotates an element around an axis
        /// </summary>
        /// <param name="center">Rotation center</param>
        /// <param name="axis">Rotation axis</param>
        /// <param name="angle">Rotation angle</param>
        /// <param name="createUndoEntry">True, if an undo entry should be created for this operation</param>
        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            // Uses the same log-and-swallow handling as Move.
            try
            {
                base.Rotate(center, axis, angle, createUndoEntry);
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Mirroring is not supported for this element
        /// </summary>
        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
            return;
        }

        /// <summary>
        /// Mirroring is not supported for this element
        /// </summary>
        public override void Mirror(Plane plane, bool createUndoEntry)
        {
            return;
        }

        /// <summary>
        /// Transform the roof element.
        /// </summary>
        /// <param name="matrix">Transformation matrix</param>
        /// <param name="createUndoEntry">True, if an undo entry should be created for this operation</param>
        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            // Uses the same log-and-swallow handling as Move and Rotate.
            try
            {
                base.Transform(matrix, createUndoEntry);
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        #endregion Transformation

        #region Interface IRepresentable

        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // All three guards must pass before drawing. The 2D outline uses newly created default
            // line and hatch properties, not settings taken from the element's properties.
            if (this.solids == null) return;
            if (this.solids.Count < 1) return;
            if (this.solidFacePolys == null) return;

            this.InsertSolid2DRep(viewMan, new LineProperties(), new HatchFillProperties());
        }

        public override void Insert3DRep(ViewMan3D viewMan)
        {
            // Uses the same guards as Insert2DRep, so the base 3D insertion only runs once solids
            // and face polygons exist.
            if (this.solids == null) return;
            if (this.solids.Count < 1) return;
            if (this.solidFacePolys == null) return;

            base.Insert3DRep(viewMan);
        }

        public virtual void RebuildTree(AECElement sender, object data)
        {
            try
            {
                // Nothing is rebuilt, not even this element's solid, unless a BaseRoofShape
                // ancestor is found.
                BaseRoofShape roofShape = this.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;

                if (roofShape != null)
                {
                    // When the shape belongs to a merge group, the surfaces of the whole group are
                    // rebuilt instead of the shape's alone.
                    BaseRoofMergeGroup roofGroup = roofShape.Parent as BaseRoofMergeGroup;
                    if (roofGroup != null)
                    {
                        roofGroup.RebuildSurfaces(false, true);
                    }
                    else
                    {
                        roofShape.RebuildSurfaces(false);
                    }

                    // The data argument is optional. Only a BaseBeamArea triggers a beam rebuild,
                    // and that rebuild is called with null arguments.
                    BaseBeamArea iBeam = data as BaseBeamArea;
                    if (iBeam != null)
                    {
                        iBeam.RebuildTree(null, null);
                    }

                    // The element's own solid is rebuilt last, after the surface and beam
                    // rebuilds.
                    this.ConstructSolidGeometry();
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        protected virtual void UpdateVisuObject()
        {
            // If no scene node has been created yet, this does nothing, so ReApply before the
            // first Apply changes no visuals.
            if (this.visualizationObject == null) return;

            this.ApplyPropertiesToSceneNode(this.visualizationObject);
        }

        /// <summary>
        /// Walks the scene node tree depth first. A node gets the material at its
        /// SolidMaterialIndex, plus the roof texture transform, only when that index lies inside
        /// the material list. For example, with three materials, indices 0 to 2 are applied, while
        /// -1 or 3 leave that node unchanged; its children are still visited.
        /// </summary>
        protected virtual void ApplyPropertiesToSceneNode(ISceneNode sceneNode)
        {
            if (sceneNode == null) return;
            if (sceneNode.SolidMaterialIndex >= 0 && sceneNode.SolidMaterialIndex < this.visualizationMaterials.Count)
            {
                sceneNode.Material.CopyFrom(this.visualizationMaterials[sceneNode.SolidMaterialIndex], false);
                sceneNode.TextureTransform.CopyValuesFrom(this.BaseProps.TextureTransform);
            }

            for (int i = 0; i < sceneNode.ChildCount; i++)
            {
                this.ApplyPropertiesToSceneNode(sceneNode.GetChild(i));
            }
        }

        #endregion

        #region Eventhandling

        #region Handling of BaseObject notifications

        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            base.OnBaseObjectNotification(eventArgs);
            BaseRoofCrease crease = eventArgs.Sender as BaseRoofCrease;
        }

        #endregion

        #endregion Eventhandling
    }
}
