/*
 * Abstract base for openings built from a construction with casements; it turns an opening into
 * view output. In the top view it may draw measuring, then fill and edges, then one of three
 * representations chosen by RepresentationProps. The section view receives the cut visualization
 * mesh, and the 3D view receives the visualization node. Subclasses supply the representation
 * properties and the default top-view objects.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Collections;
using System.Drawing.Printing;
using Torvolio.CySolid;
using Torvolio.CyGUI.Drawing;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Openings
{
	[Serializable]
	public abstract class BaseOpeningConstruction : BaseOpening
	{
        #region Additional Elements Reset

        /// <summary>
        /// Cleared each time UpdateFittings runs.
        /// </summary>
        private readonly List<ISceneNode> m_sceneNodeList = new List<ISceneNode>();

        #endregion

        #region Constructors
        public
        BaseOpeningConstruction( Document doc, BaseOpeningElementContour contour, 
	        Transform3D transformation, Vector3 referenceNormal )
        : base( doc, contour, transformation, referenceNormal )
        {
        }

        public
        BaseOpeningConstruction( Document doc, BaseOpeningContourList contours, 
	        Transform3D transformation, Vector3 referenceNormal )
		: base( doc, contours, transformation, referenceNormal )
        {            
        }

        public
        BaseOpeningConstruction( BaseOpeningConstruction source )
        : base( source )
        {
        }
        #endregion

        #region Serialization
        protected
        BaseOpeningConstruction( SerializationInfo serData, StreamingContext serStream )
        : base( serData, serStream )
        {
	        // Serialized data without additional-elements properties gets a default entry for the
	        // runtime type, so later lookups find one.
	        if( AdditionalElementsProps == null )
		        Properties.Add( new AdditionalElementsProperties(GetType(), 0) );
        }
        #endregion

        #region Insertion

        public override void Insert2DRep( ViewMan2D viewMan )
        {
	        // Openings hidden by a mutator produce no output in any view.
	        if( IsInvisibleByMutator() ) return;

            OpeningRepresentationProperties representationProps = RepresentationProps;

            if( viewMan is ViewManTopView )
            {
				Poly3 polygon = GetTopViewPoly();                

                if( ShowMeasure ) GetMeasuring( viewMan, polygon, false );

                InsertOpeningFilling2DRep( viewMan, representationProps, polygon );
                InsertOpeningEdges2DRep( viewMan, representationProps, polygon );

                switch( representationProps.RepresentationType )
                {
                    case OpeningRepresentationType.Default:
                        // Default objects come back in local coordinates and are moved into place
                        // by the element's transformation matrix.
                        V2DObjectList v2DObjs = CreateDefaultTopViewRepresentation( polygon );
                        foreach( V2DObject v2DObj in v2DObjs )
                        {
                            v2DObj.Transform( transformation.Matrix );
                            viewMan.InsertV2DObject( this, v2DObj );
                        }
                        break;
                    case OpeningRepresentationType.ObjectMesh:
	                    // The mesh is projected with the inverse of the view transform, which maps
	                    // world coordinates into the view. With no visualization object, only the
	                    // fill and edges already inserted remain.
	                    Matrix4 worldToViewMatrix = viewMan.Transform.Inverse();
	                    ISceneNode visualizationObject = GetVisualizationObject();
	                    if( visualizationObject == null ) break;
                        V2DMeshObject meshObject = new V2DMeshObject( visualizationObject, 
	                        visualizationObject.GetWorldPosition(), worldToViewMatrix, 
	                        representationProps.TopViewLineProps, 
	                        V2DObjectBehaviorFlags.Measureable | V2DObjectBehaviorFlags.Selectable,
                            	viewMan.RepresentationFlags );
                        viewMan.InsertV2DObject( this, meshObject );
                        break;

                    case OpeningRepresentationType.ObjectSymbol:
                        if( elementSymbol != null )
                        {
                            // The symbol is first scaled to the opening's Width and parentDepth,
                            // then placed with the element transformation. Transforms apply to
                            // clones, so the objects in elementSymbol are not moved here.
                            Matrix4 symTransform = representationProps.GetSymbolScaleTransformation( elementSymbol, Width, parentDepth );

                            foreach( V2DObject v2DObj in elementSymbol )
                            {
                                V2DObject clone = (V2DObject)v2DObj.Clone();
                                clone.Transform( symTransform );
                                clone.Transform( transformation.Matrix );
                                viewMan.InsertV2DObject( this, clone );
                            }
                        }
                        break;
                }
            }
            else if( viewMan is ViewManSection )
            {
                (viewMan as ViewManSection).InsertMeshObject( this, GetVisualizationObject(),
                                             representationProps.SectionLineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.Measureable | V2DObjectBehaviorFlags.Selectable );
            }
        }

        public override void Insert3DRep( ViewMan3D viewMan )
        {
	        if( IsInvisibleByMutator() ) return;

	        ISceneNode node = GetVisualizationObject();
            // Nodes that are missing or have empty world bounds are not inserted.
            if( node == null || node.WorldBounds.Empty ) return;

            // Visibility, selection and highlight are copied onto the node before insertion so the
            // 3D view shows the element's current state.
            SetElementVisibility(viewMan);
            node.Selected = objectSelected;
            node.Highlighted = objectHighlighted;

            viewMan.InsertVisualizationObject( this, node );
        }

        #endregion

        #region Properties

        public override List<HatchFillProperties> OrigFillProps
        {
            // Each read returns a new one-element list holding the top-view fill.
            get { return new List<HatchFillProperties>{ RepresentationProps.TopViewFillProps }; }
        }

        public override LineProperties OrigLineProps
        {
            get { return RepresentationProps.TopViewLineProps; }
        }

        public abstract OpeningRepresentationProperties RepresentationProps
        {
            get;
        }

        protected void
        UpdateFittings(bool reload, Construction construction = null)
        {
            m_sceneNodeList.Clear();
            // Without a construction, only the scene-node list is cleared; otherwise each casement
            // reloads its fittings.
            if( construction != null )
	            foreach( Casement casement in construction.Casements )
		            casement.LoadFittings();
        }

        #endregion

        public abstract V2DObjectList CreateDefaultTopViewRepresentation( Poly3 topViewPoly );

        public override IGeo2D Hull
        {
            // The hull is the top-view polygon projected along the Z axis into 2D.
            get { return new Poly2( GetTopViewPoly(), Util.AxisType.Z ); }
        }
	}
}
