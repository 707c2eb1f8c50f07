using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Visitor;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyGUI;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.Collections;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Base class for other AEC objects that must have a visualized representation, like windows or doors.
    /// </summary>
    [Serializable]
    public abstract class BaseOpeningObject : BaseOpening
    {
        #region Public Types

        /// <summary>
        /// Some opening types.
        /// </summary>
        public enum OpeningObjectType
        {
            /// <summary>
            /// A single leaf door with the hinges left.
            /// </summary>
            SingleLeafLeftHinge,
            /// <summary>
            /// A single leaf door with the hinges right.
            /// </summary>
            SingleLeafRightHinge,
            /// <summary>
            /// A double leaf door.
            /// </summary>
            DoubleLeaf,
            // The callers name these; each has its own value.
            OpeningSingleLock, Window,
        }
        #endregion

        #region Protected Member

        /// <summary>
        /// Flag for reverted representations (rotation about 180 degrees)
        /// </summary>
        protected bool objectReverted;
        /// <summary>
        /// Size of the visualization object without scale factor.
        /// </summary>
        protected Vector3 objectSize;
        /// <summary>
        /// Path to objectfile.
        /// </summary>
        protected string latestObjectFile;
        #endregion

        #region Constructors

        /// <summary>
        /// Constructs a new instance of BaseOpeningObject.
        /// </summary>
        public BaseOpeningObject(Document doc, BaseOpeningElementContour contour,	Transform3D transformation, Vector3 referenceNormal)
                   :
                   base(doc, contour, transformation, referenceNormal)
        {
            // The object size stays null until it is set elsewhere, so readers of ObjectSize must
            // handle null.
            objectSize = null;
        }

        /// <summary>
        /// Constructs a new instance of BaseOpeningObject.
        /// </summary>
        public BaseOpeningObject(Document doc, BaseOpeningContourList contours, Transform3D transformation, Vector3 referenceNormal)
                   :
                   base(doc, contours, transformation, referenceNormal)
        {
            objectSize = null;
        }

        /// <summary>
        /// Copy constructor for BaseOpeningObject.
        /// </summary>
        public BaseOpeningObject(BaseOpeningObject source)
                    :
                    base(source)
        {
            objectReverted = source.objectReverted;
            // The size is cloned so that copies do not share one vector; a null size stays null.
            if (source.objectSize != null)
            {
                objectSize = (Vector3)source.objectSize.Clone();
            }
            else
            {
                objectSize = null;
            }
            latestObjectFile = source.latestObjectFile;
        }

        /// <summary>
        /// Deserialization constructor for BaseOpeningObject.
        /// </summary>
        protected BaseOpeningObject(SerializationInfo info, StreamingContext context)
                    :
                    base(info, context)
        {
        }
        #endregion

        #region Abstracts

        /// <summary>
        /// Creates a default 2D plan/top view representation for the object based on its boundaries.
        /// </summary>
        public abstract V2DObjectList CreateDefaultTopViewRepresentation(Poly3 topViewPoly);

        /// <summary>
        /// Gets the openings representation properties in same manner the way it was set.
        /// </summary>
        public abstract OpeningRepresentationProperties RepresentationProps
        {
            get;
        }

        #endregion

        #region 2D and 3D Representation

        /// <summary>
        /// Inserts the 2D representation.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            OpeningRepresentationProperties props = RepresentationProps;
            // Top views get measuring, filling and edges first, and then the part chosen by the
            // representation type drawn over them.
            if (viewMan is ViewManTopView)
            {
                Poly3 poly = GetTopViewPoly();
                if (ShowMeasure)
                {
                    GetMeasuring(viewMan, poly, false);
                }
                InsertOpeningFilling2DRep(viewMan, props, poly);
                InsertOpeningEdges2DRep(viewMan, props, poly);
                switch (props.RepresentationType) 
                    
                {
                    
                    // Any type not listed below, including a future one, falls back to the default
                    // representation built from the top view polygon.
                    default:
                
                foreach (V2DObject obj in CreateDefaultTopViewRepresentation(poly))
                {
                    obj.Transform(transformation.Matrix);
                    viewMan.InsertV2DObject(this, obj);
                }
                break;
                    
                case OpeningRepresentationType.ObjectMesh:
                    
                // The inverse view transform maps the mesh from view space back into local
                // coordinates for the 2D mesh object.
                Matrix4 mT2D2Local = viewMan.Transform.Inverse();
               
                    ISceneNode mesh = GetVisualizationObject();
                    // A missing or empty mesh draws nothing here, while the filling and edges
                    // above are still drawn.
                    if (mesh == null || mesh.WorldBounds.Empty)
                        break;
                var mobj = new V2DMeshObject(mesh, mesh.GetWorldPosition(), mT2D2Local, props.TopViewLineProps, V2DObjectBehaviorFlags.None | V2DObjectBehaviorFlags.SmoothScaling, viewMan.RepresentationFlags);
                    viewMan.InsertV2DObject(this, mobj);
                    break;
                
                case OpeningRepresentationType.ObjectSymbol:
                       if (elementSymbol == null)
                        break;
                    // The symbol is scaled to the opening width and parent depth before the
                    // opening's own transformation places it.
                    Matrix4 matScale = props.GetSymbolScaleTransformation(elementSymbol, Width, parentDepth);
                    foreach (V2DObject obj in elementSymbol)
                    {
                        // Each symbol entry is cloned before transforming, so the shared symbol is
                        // never changed and repeated redraws do not add up transforms.
                        var copyObj = (V2DObject)obj.Clone();
                        copyObj.Transform(matScale);
                        copyObj.Transform(transformation.Matrix);
                        viewMan.InsertV2DObject(this, copyObj);
                    }
                  
                    break;
                }
            }
            else if (viewMan is ViewManSection) 
            {
                (viewMan as ViewManSection).InsertMeshObject(this, GetVisualizationObject(), props.SectionLineProps, 
                    HatchFillProperties.Empty, 
                    V2DObjectBehaviorFlags.None | V2DObjectBehaviorFlags.SmoothScaling | V2DObjectBehaviorFlags.Angulable);
                
                
            }
        }

        /// <summary>
        /// Inserts the 3D representation.
        /// </summary>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            // Objects hidden by a mutator add nothing to the 3D view.
            if (IsInvisibleByMutator())
            {
                return;
            }


            ISceneNode visObj = GetVisualizationObject();
            // Empty bounds are skipped as well as null, so no empty node reaches the 3D view.
            if (visObj == null || visObj.WorldBounds.Empty)
            {
                return;
            }
            // Selection and highlight state are copied onto the node every time it is inserted.
            visObj.Selected    = objectSelected;
            visObj.Highlighted = objectHighlighted;
            viewMan.InsertVisualizationObject(this, visObj);
        }
        #endregion
        #region Public Properties

        /// <summary>
        /// Gets original size of the visualization object.
        /// </summary>
        public Vector3 ObjectSize
        {
            get
            {
                return objectSize;
            }
        }
        #endregion
    }
}
