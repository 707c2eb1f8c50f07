using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CySolid;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.Terrain
{
    /// <summary>
    /// Element describing a path through some terrain.
    /// </summary>
    [Serializable]
    public class TerrainElementPath : BaseTerrainElement, ITerrainAreaAndVolumeProvider
    {
        private Poly3 polygon;

        /// <summary>
        /// Instantiate a TerrainElementPath instance.
        /// </summary>
        /// <param name="doc">Target document on which to insert the element.</param>
        /// <param name="defaultProperties">Properties to use by default.</param>
        public TerrainElementPath(Document doc, TerrainElementPathProperties defaultProperties)
            : base(doc)
        {
            // The defaults are cloned so that later edits of this path never change the caller's
            // default properties.
            TerrainElementPathProperties props = (TerrainElementPathProperties)defaultProperties.Clone();
            objectProps.Add(props);
            // The material is pushed into visualizationMaterials before the geometry is built, so
            // the first visualization uses the path's material.
            props.Materials.CloneOrInstantiateVisuMaterials();
            props.Material.UpdateVisuMaterials(visualizationMaterials);
            ConstructSolidGeometry();
            SetName();
        }

        /// <summary>
        /// Used for elements without a document, such as dialog previews; no name is assigned
        /// because SetName searches the document.
        /// </summary>
        internal TerrainElementPath(TerrainElementPathProperties props)
            : base((Document)null)
        {
            objectProps.Add(props);
            props.Materials.InstantiateVisuMaterials(false);
            props.Material.UpdateVisuMaterials(visualizationMaterials);
            ConstructSolidGeometry();
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source">TerrainElementPath instance to be copied.</param>
        public TerrainElementPath(TerrainElementPath source)
            : base(source)
        {
            // The widened outline is copied so that the copy and the source never share one
            // polygon.
            this.polygon = new Poly3(source.polygon);
            Props.Material.UpdateVisuMaterials(visualizationMaterials);
        }

        /// <summary>
        /// Initializes a new instance of the TerrainElementPath class that is serializable.
        /// </summary>
        /// <param name="info">The SerializationInfo to populate data.</param>
        /// <param name="context">The destination (see StreamingContext) for this serialization.</param>
        protected TerrainElementPath(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Set the name of the terrain path.
        /// </summary>
        protected sealed override void SetName()
        {
            // Existing paths in the document are collected so that CreateName can pick a name not
            // yet in use.
            List<TerrainElementPath> list = Document.FindBaseObjectsByType<TerrainElementPath>(false, (BFoil)null, true);
            List<BaseTerrainElement> utilList = new List<BaseTerrainElement>();
            utilList.AddRange(list);
            CreateName(utilList, ResourceHelper.GetString("strTerrainElementPath"));
        }

        /// <summary>
        /// This method is called after the dialog data has been applied to this object. This method
        /// is necessary to correctly update the visualization object and the solid.
        /// </summary>
        /// <param name="eventArgs">Event arguments describing the change of data in dialog.
        /// The eventArgs can be null if the calling method called ApplyData(bool).</param>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);
            Props.Material.UpdateVisuMaterials(visualizationMaterials);
            // Without dialog event data, as with ApplyData(bool), everything is rebuilt and the
            // outline is moved into place with the element transformation.
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                ConstructSolidGeometry();
                // ConstructSolidGeometry yields the outline in local coordinates, so the
                // transformation must be applied after it and exactly once.
                polygon.Transform(transformation.Matrix);
                CreateVisualizationObject();
                return;
            }
            switch (eventArgs.EventArgs.Reason)
            {
                case DialogChangeReason.LineVisibility:
                    UpdateVisualizationObject();
                    break;
                // For dialog data changes the outline is rebuilt but not transformed, unlike the
                // branch for null event data.
                case DialogChangeReason.Data:
                    {
                        ConstructSolidGeometry();
                        visualizationObject = CreateVisualizationObject();
                        break;
                    }
            }
        }

        /// <summary>
        /// Create the twodimensional representation of the terrain element.
        /// </summary>
        /// <param name="viewMan">Used to insert the 2D element.</param>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            if (IsInvisibleByMutator())
            {
                return;
            }
            ViewManTopView topView = viewMan as ViewManTopView;
            if (topView != null)
            {
                // In top view the 3D outline is projected along the Z axis and always drawn closed
                // with the bed's line and fill styles; other views use the base representation.
                Poly2 p2 = new Poly2(polygon, AxisType.ZAxis);
                p2.Closed = true;
                viewMan.InsertPoly2(this, p2, Props.LineProps, Props.FillProps, V2DObjectBehaviorFlags.Default);
            }
            else
            {
                base.Insert2DRep(viewMan);
            }
        }

        /// <summary>
        /// Clone the path object.
        /// </summary>
        /// <returns>Copy of the terrain path element with a new identifier.</returns>
        public override object Clone()
        {
            TerrainElementPath obj = new TerrainElementPath(this);
            // A plain clone gets a new identity; CloneUndo keeps the old one so that undo restores
            // the same object.
            obj.objectGuid = Guid.NewGuid();
            return obj;
        }

        /// <summary>
        /// Clone the path object for undo operation.
        /// </summary>
        /// <returns>Copy of the object.</returns>
        public override object CloneUndo()
        {
            return new TerrainElementPath(this);
        }

        /// <summary>
        /// The method returns the readable name of the type of the object without any backslashes.
        /// </summary>
        /// <param name="nameCase">The string case of the returned name.</param>
        /// <returns>A human readable name of the type of the element.</returns>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            if (nameCase == TypeNameCase.CamelCase)
            {
                return ResourceHelper.GetString("strTerrainElementPath");
            }
            return base.GetTypeName(nameCase);
        }

        /// <summary>
        /// Prepare the object's property dialog.
        /// </summary>
        /// <param name="args">Dialog page argument list.</param>
        /// <returns>The list of added dialog pages, or null if no arguments were given.</returns>
        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            if (args == null)
            {
                return null;
            }
            ((System.Windows.Forms.Control)args.PageDialog).Text = ResourceHelper.GetString("strTerrainDlgTitle");
            IList pageList = AddDialogPages(args);
            // Dialog edits are applied immediately as they change, which drives the switch in
            // OnAppliedData.
            args.PageDialog.DataEventHandling = Torvolio.CyGUI.Base.PageEventHandlingType.ApplyOnChange | Torvolio.CyGUI.Base.PageEventHandlingType.AlertOnChange;
            return pageList;
        }

        /// <summary>
        /// Move a terrain element along a specific length defined by a 3d-vector.
        /// </summary>
        /// <param name="translation">A vector defining target direction and length of the move.</param>
        /// <param name="createUndoEntry">true, if undo entry should be created, false otherwise.</param>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            base.Move(translation, createUndoEntry);
        }

        /// <summary>
        /// Returns this object's visualization object.
        /// If this object's visualization object is null, it will be created first.
        /// </summary>
        /// <returns>Returns a ISceneNode object containing vector graphic operations.</returns>
        public override ISceneNode GetVisualizationObject()
        {
            // Checked before the base call because that call may create the visualization object;
            // only a newly created one receives the extra update.
            bool firstTry = visualizationObject == null;
            ISceneNode visObj = base.GetVisualizationObject();
            if (firstTry)
            {
                UpdateVisualizationObject();
            }
            return visObj;
        }

        /// <summary>
        /// This method constructs the path polygon out of current properties.
        /// Any existing solid object will be cleared first.
        /// </summary>
        public sealed override void ConstructSolidGeometry()
        {
            base.ClearSolidGeometry();
            // The old visualization is released because it was built from the previous outline.
            if (visualizationObject != null)
            {
                DisposeVisualizationObject(false);
            }
            TerrainElementPathProperties path = Props;
            if (path == null)
            {
                return;
            }
            // The centre line is widened by Width into a closed plan outline in local coordinates;
            // the callers transform it afterwards where needed.
            polygon = TerrainMath.ExtrudePathToPolygon(Props.Poly, path.Width);
        }

        /// <summary>
        /// Do things neccessary after deserialization.
        /// </summary>
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
            // After loading, a missing base texture is restored from the assigned material so that
            // the path is not drawn untextured.
            if (visualizationMaterials != null && visualizationMaterials.Count > 0 && visualizationMaterials[0].BaseTexture == null)
            {
                visualizationMaterials[0].BaseTexture = Props.Material.VisuMaterial.BaseTexture;
            }
        }

        /// <summary>
        /// Reconstruct the solid geometry of the terrain element.
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            ConstructSolidGeometry();
            // The outline is rebuilt in local coordinates, so it is moved into place again after
            // reconstruction.
            polygon.Transform(transformation.Matrix);
        }

        /// <summary>
        /// Gets the property data of the terrain element.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.CommonLevel0)]
        public TerrainElementPathProperties Props
        {
            get
            {
                return objectProps.GetTypedObject(typeof(TerrainElementPathProperties)) as TerrainElementPathProperties;
            }
        }

        #region ISerializable Members
        /// <summary>
        /// Populates a SerializationInfo with the data needed to serialize the target object.
        /// </summary>
        /// <param name="info">The SerializationInfo to populate data.</param>
        /// <param name="context">The destination (see StreamingContext) for this serialization.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Gets the polygon in the element's local coordinate system.
        /// </summary>
        public override Poly3 ElementPolygon
        {
            get
            {
                if (polygon == null)
                {
                    ConstructSolidGeometry();
                }
                return polygon;
            }
        }

        /// <summary>
        /// Gets the texture transformation.
        /// </summary>
        public override Transform3D TextureTransform
        {
            get
            {
                return Props.TextureTransform;
            }
        }
        #endregion

        /// <summary>
        /// Reshape a BaseTerrainElement by changing the point positions.
        /// </summary>
        /// <param name="reshapeData">Contains a list of points.</param>
        /// <param name="createUndoEntry">true, if an undo entry should be created, false otherwise.</param>
        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
        {
            base.Reshape(reshapeData, createUndoEntry);

            if (reshapeData != null && reshapeData.newGeo != null)
            {
                TerrainElementPathProperties props = Props;
                Poly3 reshapedPoly = reshapeData.newGeo as Poly3;
                if (reshapedPoly != null && props != null)
                {
                    // A copy of the reshaped centre line is stored so that later changes to the
                    // reshape data do not reach the properties.
                    props.Poly = new Poly3(reshapedPoly);
                    ConstructSolidGeometry();
                    Model.BEnvironment env = AECManager.GetEnvironment(this.objectDocument);
                    if (env != null)
                    {
                        // The surrounding terrain is rebuilt because it depends on where the path
                        // lies.
                        env.Terrain.TerrainObject.Rebuild(false);
                    }
                }
            }
        }

        /// <summary>
        /// Gets the high-level geometric data.
        /// </summary>
        public override IGeo3D GeometricData
        {
            get
            {
                TerrainElementPathProperties props = Props;
                // A centre line with fewer than two points has no geometry, so null is returned.
                if (props != null && props.Poly.PointCount > 1)
                {
                    // The transform is applied to a copy, so the stored centre line stays in local
                    // coordinates.
                    Poly3 poly = new Poly3(props.Poly);
                    poly.Transform(transformation.Matrix);
                    return new Poly3(poly);
                }
                return null;
            }
        }

        /// <inheritdoc cref="ITerrainAreaAndVolumeProvider"/>
        public double Height
        {
            get
            {
                return Props.Height;
            }
        }

        /// <inheritdoc cref="ITerrainAreaAndVolumeProvider"/>
        public double HeightBelowGround
        {
            get
            {
                return Props.HeightBelowGround;
            }
        }

        /// <inheritdoc cref="ITerrainAreaAndVolumeProvider"/>
        public double Area
        {
            // Area and volumes are plain stored values, written by code outside this class, and
            // are not derived from the outline here.
            get;
            set;
        }

        /// <inheritdoc cref="ITerrainAreaAndVolumeProvider"/>
        public double VolumeAboveGround
        {
            get;
            set;
        }

        /// <inheritdoc cref="ITerrainAreaAndVolumeProvider"/>
        public double VolumeBelowGround
        {
            get;
            set;
        }

        /// <inheritdoc cref="ITerrainAreaAndVolumeProvider"/>
        public Solid ExcavationSolid
        {
            get;
            set;
        }
    }
}
