using System;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CySolid;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyGUI;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyRoof;

namespace FenviVan.MelvaTix.Elements.Roof
{
    /// <summary>
    /// BaseRoofOuterSurface class of MelvaTix assembly.
    /// </summary>
    /// <remarks>
    /// <para><strong>Title</strong>: 
    /// BaseRoofOuterSurface.cs file - a class for creation/management of the 
    /// base roof outer surface element for use in CyArchi3D Aided Roof System.
    /// </para>
    /// </remarks>
    [Serializable]
    public class BaseRoofOuterSurface : BaseRoofSurfacePlate, IAECTreeElement, ISerializable, ICustomTaskProvider
    {
        #region Constructors & destructor

        /// <summary>
        /// A constructor for the roof outer surface element.
        /// </summary>
        /// <param name="doc">Document document.</param>
        /// <param name="props">RoofOuterSurfaceProperties props.</param>
        /// <param name="surPoly">CyRoofSurface surPoly.</param>
        public BaseRoofOuterSurface(
            Document doc, 
            RoofOuterSurfaceProperties props,
            CyRoofSurface surPoly)
                : base(doc, props, surPoly)
        {
            // Nothing to do (so far)
        }

        /// <summary>
        /// A copy cosntructor.
        /// </summary>
        /// <param name="src">BaseRoofOuterSurface src.</param>
        public BaseRoofOuterSurface(BaseRoofOuterSurface src) 
            : base(src)
        {
            // Nothing to do (so far)
        }

        /// <summary>
        /// A deserialization constructor.
        /// </summary>
        /// <param name="info">SerializationInfo info.</param>
        /// <param name="context">StreamingContext context</param>
        public BaseRoofOuterSurface(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            //Nothing to do (so far)
        }

        #endregion constructors

        #region Methods

        #region ISerializable
        /// <summary>
        /// Overrides methods to fill custom serialization information.
        /// </summary>
        /// <param name="info">SerializationInfo info.</param>
        /// <param name="context">StreamingContext context.</param>
        public override void GetObjectData(
            SerializationInfo info, 
            StreamingContext context)
        {
            //Fill standard properties
            base.GetObjectData(info, context);
        }

        #endregion ISerializable

        #region Public methods

        /// <summary>
        /// Virtual member function for object copying (clonning).
        /// Overrides for the BaseRoofOuterSurface is present.
        /// </summary>
        /// <returns>Object - base type.</returns>
        public override object Clone()
        {
            // The copy constructor carries over the source's object GUID along with the rest of
            // its state.
            BaseRoofOuterSurface cloned = new BaseRoofOuterSurface(this);
            // A fresh GUID makes the clone a separate element rather than a second reference to
            // the source's identity.
            cloned.objectGuid = Guid.NewGuid(); //override objectGuid!
            return cloned as object;
        }

        /// <summary>
        /// Virtual member function for object copying for undo operations.
        /// Overrides for the BaseRoofOuterSurface is present.
        /// Note: Difference between Clone() and CloneUndo() is that the former
        /// overrides objectGuid while the latter just makes clone.
        /// </summary>
        /// <returns>Object - base type.</returns>
        public override object CloneUndo()
        {
            // The GUID is kept unchanged, so the undo copy can stand in for the source element
            // when it is restored.
            BaseRoofOuterSurface cloned = new BaseRoofOuterSurface(this);
            return cloned as object;
        }

        /// <summary>
        /// 'IElement' interface realisation.
        /// </summary>
        /// <returns>ISceneNode.</returns>
        public override ISceneNode GetVisualizationObject()
        {
            // The group is built only on the first call that finds Solids present and is cached
            // afterwards. If Solids is null, the cached value, possibly null, is returned.
            if ((visualizationObject == null) && (Solids != null))
            {
                //--> 22-11-2012
                IGroupNode groupNode = SceneManager.CreateGroupNode();
                // The group carries the element's GUID, which links a scene selection back to this
                // element.
                groupNode.GUID = ObjectGuid;
                foreach (Solid solid in this.solids)
                {
                    ISceneNode node = solid.VisualizationObject(this.VisualizationMaterials);
                    // Nodes without a material skip recolouring but are still added to the group.
                    if (node.Material != null)
                    {
                        // Set color of the solid surface
                        node.Material.BaseColor = new Color4(0.0f, 0.0f, 1.0f);
                        // The texture is dropped so the plain blue is shown without a pattern.
                        node.Material.BaseTexture = null;
                        node.Material.Transparency = 0.0;
                    }

                    groupNode.AddChild(node);
                }
                visualizationObject = groupNode as ISceneNode;

                // Selection works on the whole group, so picking any solid selects the outer
                // surface.
                groupNode.Selectable = true;    // Select solid
                groupNode.LockDispose = true;
                //<-- 22-11-2012
            }

            return visualizationObject as ISceneNode;
        }
        #endregion Public methods
        #endregion methods
        #region Accessors & mutators

        /// <summary>
        /// Gets object properties of the RoofOuterSurfaceProperties type.
        /// </summary>
        public RoofOuterSurfaceProperties OuterSurfaceProperties
        {
            // Returns null when the stored properties are not of the RoofOuterSurfaceProperties
            // type.
            get { return objectProps.GetTypedObject(typeof(RoofOuterSurfaceProperties))
                as RoofOuterSurfaceProperties; }
        }

        #endregion accessors and mutators
    }
}
