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
    /// BaseRoofLivingSurface class of MelvaTix assembly.
    /// </summary>
    /// <remarks>
    /// <para><strong>Title</strong>: 
    /// BaseRoofLivingSurface.cs file - a class for creation/management of the 
    /// base roof living surface element for use in CyArchi3D Aided Roof System.
    /// </para>
    /// </remarks>
    [Serializable]
    public class BaseRoofLivingSurface : BaseRoofSurfacePlate, IAECTreeElement, ISerializable, ICustomTaskProvider
    {
        #region Constructors & destructor

        /// <summary>
        /// A constructor for the roof living surface element.
        /// </summary>
        /// <param name="doc">Document document.</param>
        /// <param name="props">RoofLivingSurfaceProperties props.</param>
        /// <param name="surPoly">CyRoofSurface surPoly.</param>
        public BaseRoofLivingSurface(
            Document doc, 
            RoofLivingSurfaceProperties props,
            CyRoofSurface surPoly)
                : base(doc, props, surPoly)
        {
            // Nothing to do (so far)
        }

        /// <summary>
        /// A copy cosntructor.
        /// </summary>
        /// <param name="src">BaseRoofLivingSurface src.</param>
        public BaseRoofLivingSurface(BaseRoofLivingSurface src) 
            : base(src)
        {
            // Nothing to do (so far)
        }

        /// <summary>
        /// A deserialization constructor.
        /// </summary>
        /// <param name="info">SerializationInfo info.</param>
        /// <param name="context">StreamingContext context</param>
        public BaseRoofLivingSurface(SerializationInfo info, StreamingContext context)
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
        /// Overrides for the BaseRoofLivingSurface is present.
        /// </summary>
        /// <returns>Object - base type.</returns>
        public override object Clone()
        {
            // The copy constructor carries over everything the base copy holds, including the
            // object GUID, so the copy starts out sharing the source's identity.
            BaseRoofLivingSurface cloned = new BaseRoofLivingSurface(this);
            // A fresh GUID makes the clone a separate element; without it the copy and the source
            // would carry the same identity, and the scene group built later would get that same
            // GUID.
            cloned.objectGuid = Guid.NewGuid(); //override objectGuid!
            return cloned as object;
        }

        /// <summary>
        /// Virtual member function for object copying for undo operations.
        /// Overrides for the BaseRoofLivingSurface is present.
        /// Note: Difference between Clone() and CloneUndo() is that the former
        /// overrides objectGuid while the latter just makes clone.
        /// </summary>
        /// <returns>Object - base type.</returns>
        public override object CloneUndo()
        {
            // The GUID is kept on purpose, so the undo copy stands for the same element as the
            // source and can be matched back to it.
            BaseRoofLivingSurface cloned = new BaseRoofLivingSurface(this);
            return cloned as object;
        }

        /// <summary>
        /// 'IElement' interface realisation.
        /// </summary>
        /// <returns>ISceneNode.</returns>
        public override ISceneNode GetVisualizationObject()
        {
            // The group is built once and cached; later calls return the same node until
            // visualizationObject is cleared. With Solids null nothing is built and the cached
            // value, possibly null, is returned.
            if ((visualizationObject == null) && (Solids != null))
            {
                //--> 22-11-2012
                IGroupNode groupNode = SceneManager.CreateGroupNode();
                // The group takes the element's GUID, so a selection in the scene can be traced
                // back to this element.
                groupNode.GUID = ObjectGuid;
                foreach (Solid solid in this.solids)
                {
                    ISceneNode node = solid.VisualizationObject(this.VisualizationMaterials);
                    // Only nodes that have a material are recoloured; a node without one is still
                    // added to the group as it is.
                    if (node.Material != null)
                    {
                        // Set color of the solid surface
                        node.Material.BaseColor = new Color4(0.0f, 1.0f, 0.0f);
                        // The texture is cleared so the plain colour is what gets drawn.
                        node.Material.BaseTexture = null;
                        node.Material.Transparency = 0.0;
                    }

                    groupNode.AddChild(node);
                }
                visualizationObject = groupNode as ISceneNode;

                // The group is selectable as a whole, so a click on any of its solids picks the
                // living surface.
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
        /// Gets object properties of the RoofLivingSurfaceProperties type.
        /// </summary>
        public RoofLivingSurfaceProperties LivingSurfaceProperties
        {
            // Returns null when the stored properties are not of the RoofLivingSurfaceProperties
            // type.
            get { return objectProps.GetTypedObject(typeof(RoofLivingSurfaceProperties))
                as RoofLivingSurfaceProperties; }
        }

        #endregion accessors and mutators
    }
}
