/*
 * Provides the shared behaviour of joint elements tied to a node of an NC tree. The constructor
 * registers the given properties and links their materials to this element's visualization
 * material list. Applied dialog data, reloaded references and notifications from steel girders
 * each lead back to ConstructSolidGeometry and, where needed, to a remove-then-insert cycle with
 * the document's view managers so that views pick up new solids. Properties are found by scanning
 * the element's Properties list, and the NC node (Bough) and texture settings are read through the
 * first BaseNcJointProperties entry. ConstructSolidGeometry does nothing at this level, and
 * derived types can override it.
 */
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using System;
using System.Collections.Generic;



using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;

using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Controls;
using System.Linq;
using System.Runtime.Serialization;

namespace FenviVan.MelvaTix.Elements.Beams
{
    /// <summary>
    /// Abstract joint element. Clone and CloneUndo must be supplied by derived types, and
    /// TextureTransform too.
    /// </summary>
    [Serializable]
    public abstract class BaseNcJoint : AECElement, ISerializable
    {
        public abstract override System.Object Clone();

        public abstract override object CloneUndo();

        /// <summary>
        /// With null properties, the element is created without any property set or material link.
        /// </summary>
        public BaseNcJoint(Document doc, AECProperties properties, bool cloneVisuMat) : base(doc)
        {
            if (properties != null)
            {
                this.objectProps.Add(properties);

                // When cloneVisuMat is set, the materials get their own visualization materials
                // before they are linked.
                if (cloneVisuMat) properties.Materials.CloneOrInstantiateVisuMaterials();
                // If this element's visualization list exists but is empty, each material's
                // visualization index is reset first, and UpdateVisuMaterials then fills the list.
                if (this.visualizationMaterials != null && this.visualizationMaterials.Count < 1)
                    foreach (IAECMaterial item in properties.Materials) ((AECMaterial)item).ResetVisuMaterialIndex();
                properties.Materials.UpdateVisuMaterials(this.visualizationMaterials);
            }
        }

        public BaseNcJoint(BaseNcJoint src) : base(src)
        {
        }
        #region Serialization
        public BaseNcJoint(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {

        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }
        #endregion
        
        /// <summary>
        /// Reacts to dialog data being applied. It first syncs materials, then decides how much to
        /// rebuild from the change reason.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            AECProperties aecProps = this.GetAECProperties;
            if (aecProps != null)
            {
                aecProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
            }

            // Without a reason, for example when eventArgs or its inner args are null, geometry
            // and the scene object are fully rebuilt.
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                this.ConstructSolidGeometry();
                this.visualizationObject = CreateVisualizationObject();
                return;
            }

            switch (eventArgs.EventArgs.Reason)
            {
                // Only materials changed, so the existing scene nodes are recoloured and the
                // geometry is kept.
                case DialogChangeReason.MaterialsUpdated:
                    this.UpdateVisualMaterials();
                    break;
                // Attribute changes need neither a geometry nor a material update here.
                case DialogChangeReason.AttributesUpdated:
                    break;
                case DialogChangeReason.All:
                    this.ConstructSolidGeometry();
                    this.visualizationObject = CreateVisualizationObject();
                    break;
                default:break;
            }
        }

        /// <summary>
        /// Runs after loading or undo. It re-syncs materials and re-anchors the NC node. Any
        /// exception is logged with its stack trace and not rethrown.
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

                // The stored node is inserted under the root of a fresh NcTree, and the node
                // returned by InsertBough replaces the old reference.
                if (this.Bough != null)
                {
                    NcTree tree = new NcTree();
                    this.Bough = tree.Root.InsertBough(this.Bough);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
            }
        }

        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            this.ConstructSolidGeometry();
        }

        /// <summary>
        /// Moving is the only modification allowed. The result is true whenever the Move flag is
        /// among the given flags, even if other flags are set.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            if (FlagSet.AnyFlagsSet(modification, Modifications.Move)) return true;

            return false;
        }

        public abstract Transform3D TextureTransform { get; }

        /// <summary>
        /// Called when [clip element].
        /// </summary>
        /// <param name="element">The element.</param>
        /// <returns></returns>
        public virtual bool OnClipElement(AECElement element)
        {
            return false;
        }
        
        /// <summary>
        /// Top views draw every face polygon of every solid that has at least one contour, using
        /// default line and hatch properties. Other 2D views use the base drawing. Nothing is drawn
        /// when there are no solids.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {            
            try
            {
                if (this.solids == null) return;
                if (this.solids.Count < 1) return;

                if (viewMan is ViewManTopView)
                {
                    foreach (Solid solid in this.solids)
                    {
                        foreach (Poly3Ex polyEx in solid.FacesPolys())
                        {
                            if (polyEx.Contours.Count >= 1)
                                viewMan.InsertPoly3Ex(this, polyEx, new LineProperties(), new HatchFillProperties(), V2DObjectBehaviorFlags.Default);
                        }
                    }
                }
                else
                {
                    base.Insert2DRep(viewMan);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
            }
        }

        /// <summary>
        /// Skips the 3D representation when there are no solids.
        /// </summary>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            try
            {
                if (this.solids == null) return;
                if (this.solids.Count < 1) return;

                base.Insert3DRep(viewMan);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
            }
        }

        /// <summary>
        /// Only notifications sent by a BaseSteelGirder are handled. All other senders stop after
        /// the base call.
        /// </summary>
        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            base.OnBaseObjectNotification(eventArgs);

            if (eventArgs.Sender is BaseSteelGirder != true) return;

            switch (eventArgs.Description)
            {
                // Girder Changed / Moved / ...
                case BaseObjectEventDescription.ASSOCIATED_CHANGED:
                case BaseObjectEventDescription.REPLACE_SOLIDS:

                    // Geometry is rebuilt before any view refresh, so the reinserted views get the
                    // new solids.
                    this.ConstructSolidGeometry();

                    foreach (AECElement el in this.GetJointedElements())
                    {
                        // Jointed elements that are not BaseSteelGirder reach OnClipElement as
                        // null through the "as" cast. Only elements for which it returns true are
                        // removed and reinserted.
                        if (this.OnClipElement(el as BaseSteelGirder))
                        {
                            this.Document.ViewManRemove(el, true);
                            this.Document.ViewManInsert(el, true);
                        }
                    }

                    this.Document.ViewManRemove(this, true);
                    this.Document.ViewManInsert(this, true);

                    break;
                default: break;
            }
        }

        /// <summary>
        /// Removes the element from the views before rebuilding its solids and inserts it again
        /// afterwards.
        /// </summary>
        public void CreateBaseNcJointViewObject()
        {
            try
            {
                this.Document.ViewManRemove(this, true);
                this.ConstructSolidGeometry();
                this.Document.ViewManInsert(this, true);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
            }
        }

        /// <summary>
        /// Calls UpdateModifiedChanged
        /// </summary>
        public void CallUpdateModifiedObjectChanged()
        {
            // Raises ASSOCIATED_CHANGED with this element as sender.
            this.UpdateModified(new BaseObjectEventArgs(this, BaseObjectEventDescription.ASSOCIATED_CHANGED, null));
        }

        /// <summary>
        /// Every branch of the switch is empty. After the try block, the event always reaches
        /// base.UpdateModified, even when an exception was logged.
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            try
            {
                if (eventArgs.Sender is BaseNcJoint)
                {
                    switch (eventArgs.Description)
                    {
                        case BaseObjectEventDescription.ASSOCIATED_CHANGED:
                            break;
                        case BaseObjectEventDescription.DATA__APPLIED:
                            break;
                        case BaseObjectEventDescription.DATA__REAPPLIED:
                            break;
                        case BaseObjectEventDescription.MOTION:
                            break;
                        case BaseObjectEventDescription.MOTION__FINISHED:
                            break;
                        case BaseObjectEventDescription.REPLACE_SOLIDS:
                            break;
                        case BaseObjectEventDescription.SECTION_VIEWS:
                            break;
                        case BaseObjectEventDescription.VISUALIZATION_CHANGED:
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
            }

            base.UpdateModified(eventArgs);
        }

        public override void ConstructSolidGeometry()
        { 
        }

        /// <summary>
        /// Copies the material from another instance.
        /// </summary>
        /// <param name="material">The material.</param>
        public void CopyMaterialFrom(AECMaterial material)
        {
            // A null material leaves the joint's material untouched.
            if (material == null) return;

            try
            {
                if (material != null)
                {
                    // If the joint's material is not an AECMaterial, the cast yields null. The
                    // NullReferenceException that follows is logged and the method returns.
                    AECMaterial thisMaterial = this.NcJointProperties.Material as AECMaterial;

                    thisMaterial.CopyValuesFrom(material);

                    // After copying, the visualization index is reset and the material is linked
                    // to this element's list again.
                    thisMaterial.ResetVisuMaterialIndex();
                    thisMaterial.UpdateVisuMaterials(this.visualizationMaterials);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
                return;
            }
        }

        /// <summary>
        /// Calculates the plane through the matrix origin with the matrix x axis as normal.
        /// </summary>
        public PlanePN GetPlaneFromMatrix(Matrix4 m4)
        {
            try
            {
                // The normal is the image of unit X minus the origin, which is the transformed x
                // axis. Example: a pure translation by (1,2,3) maps unitX to (2,2,3), which gives
                // the normal (1,0,0).
                return new PlanePN(m4.Origin, Matrix4.Multiply(m4, Vector3.unitX) - m4.Origin);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
                return null;
            }
        }

        /// <summary>
        /// Returns the referenced elements.
        /// </summary>
        /// <returns></returns>
        public List<AECElement> GetJointedElements()
        {
            try
            {
                // Only references that resolve to an AECNcNodeElement are kept. Unknown guids and
                // other types are skipped. A null guid list, or an exception, gives an empty list.
                List<AECElement> girderList = new List<AECElement>();

                if (this.ReferencedGuids != null)
                {
                    foreach (Guid id in this.ReferencedGuids)
                    {
                        AECElement el = this.Document.FindBaseObjectByGuid(id) as AECNcNodeElement;
                        if (el != null)
                        {
                            girderList.Add(el);
                        }
                    }
                }

                return girderList;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
                return new List<AECElement> ();
            }
        }

        /// <summary>
        ///   Gets the AEC properties.
        /// </summary>
        public AECProperties GetAECProperties
        {
            get
            {
                // Returns the first AECProperties entry in list order, or null if there is none.
                foreach (BaseProperties item in this.Properties)
                {
                    AECProperties itemAsAEC = item as AECProperties;
                    if (itemAsAEC != null)
                    {
                        return itemAsAEC;
                    }
                }

                return null;
            }
        }
        
        public BaseNcJointProperties NcJointProperties
        {
            // Checks index 0 first, then scans the whole list. If no BaseNcJointProperties entry
            // exists, a warning is logged and null is returned.
            get
            {
                // most probaply there's only one set of those properties
                BaseNcJointProperties casted = this.Properties[0] as BaseNcJointProperties;
                if (casted != null) return casted;
                
                foreach (var p in this.Properties)
                {
                    casted = p as BaseNcJointProperties;
                    if (casted != null) return casted;
                }
                
                Torvolio.PrilaZo.Logging.Log(this, "Grrr", LoggingType.WARNING);                

                return casted;
            }
        }
        /// <summary>
        /// Reads and writes the NC node stored in the joint properties.
        /// </summary>
        public NcNode Bough
        {
            get
            {
                return this.NcJointProperties.Bough;
            }
            set
            {
                this.NcJointProperties.Bough = value;
            }
        }

        private void UpdateVisualMaterials()
        {
            if (this.visualizationObject == null)
            {
                return;
            }

            this.UpdateVisuMaterialRecursively(this.visualizationObject);
        }

        /// <summary>
        /// Depth-first walk over the scene tree. Nodes with an out-of-range SolidMaterialIndex keep
        /// their material, but their children are still visited. Example: with 2 visualization
        /// materials, index 2 or -1 is skipped, while 0 and 1 are copied along with the texture
        /// transform.
        /// </summary>
        private void UpdateVisuMaterialRecursively(ISceneNode obj)
        {
            try
            {
                if (obj == null)
                {
                    return;
                }

                if (obj.SolidMaterialIndex >= 0 && obj.SolidMaterialIndex < this.visualizationMaterials.Count)
                {
                    obj.Material.CopyFrom(this.visualizationMaterials[obj.SolidMaterialIndex], false);
                    obj.TextureTransform.CopyValuesFrom(this.NcJointProperties.TextureTransform);
                }

                for (int ii = 0; ii < obj.ChildCount; ii++)
                {
                    this.UpdateVisuMaterialRecursively(obj.GetChild(ii));
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
            }
        }

        /// <summary>
        /// The first material of the first AECProperties entry, or null when the element has no
        /// such entry.
        /// </summary>
        public IAECMaterial Material
        {
            get
            {
                AECProperties props = this.GetAECProperties;
                if (props == null) return null;

                return props.Materials[0];
            }
        }
    }
}
