/*
 * Models a timber-frame member held in a wall as a single box solid. Its Height, Depth and Width
 * are placed along the axes according to TimberFramePartType, and a second box without materials
 * is kept as a hull. ConstructSolidGeometry runs a fixed sequence: it clears the old geometry,
 * builds the material solid, then rebuilds the anchor points, the measure lines and the hull, all
 * from the current transformation. Dialog data comes from the parent's property list rather than
 * the beam's own. In top view the beam draws a movable point and a solid outline, and in section
 * view a vertical line and a solid outline. The volume is computed from the solids list, which
 * leaves out the hull.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.TimberConstruction;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Grids;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Editing;

namespace Torvolio.CaltaRa.Elements {
	[Serializable]
	public class BaseWoodenBeam : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IVolumeProvider
	{

		/// <summary>
		/// Both lists are readonly and are cleared and refilled on each rebuild, so the instances
		/// returned by MeasureIntersectionLines and AnchorPoints stay current.
		/// </summary>
		protected readonly Line3List measureIntersectionLines = new Line3List();
		protected readonly Vector3List anchorPoints = new Vector3List();
        public override string DialogTitle { get; } = Strings.strWall;

	    #region Konstruktoren

		public BaseWoodenBeam(Torvolio.CyCore.Document doc, BaseWoodenBeamProperties beamProperties, Transform3D transform3D, 
            BaseWall baseWall) : base(doc) {
		    // The beam stores a clone of the passed properties, not the instance itself.
		    BaseWoodenBeamProperties cloneProps = (BaseWoodenBeamProperties)beamProperties.Clone();
		    objectProps.Add(cloneProps);
			// The transformation and Parent are set before ConstructSolidGeometry because every
			// solid, anchor point and edge is transformed by this matrix.
			transformation.CopyValuesFrom(transform3D);
            cloneProps.Materials.CloneOrInstantiateVisuMaterials();
            cloneProps.Material.UpdateVisuMaterials(visualizationMaterials);
            Parent = baseWall;
			ConstructSolidGeometry();
		}

		public BaseWoodenBeam(BaseWoodenBeam source) : base(source)
		{
		}

		public BaseWoodenBeam(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

        #endregion

        public override object CloneUndo()
		{
            // Unlike Clone, no new Guid is assigned, so the copy stands for the same object when
            // undo restores it.
            return new BaseWoodenBeam(this);
        }

	    public override object Clone()
	    {
	        var woodenBeam = new BaseWoodenBeam(this) {
	            objectGuid = Guid.NewGuid()
	        };
	        return woodenBeam;
	    }

	    public override IList GetDataFromObject(bool deepCopyDataObjects)
	    {
	        // Returns the parent's properties, not the beam's own. A deep copy uses Copy, and
	        // otherwise Clone is used.
	        if (deepCopyDataObjects) {
	            return Parent.Properties.Copy();
	        }

			return (BasePropertiesCollList)Parent.Properties.Clone();
			
		}


	    #region 2D Rep

	    public override void Insert2DRep(ViewMan2D viewMan)
	    {
            
            if (IsInvisibleByMutator()) {
                return;
            }

            // The translation of the transformation is the beam's insertion point in both views.
            var position = transformation.ExtractTranslate();
            
			if (viewMan is ViewManTopView) {
				viewMan.InsertPoint(this, position, MarkerProperties.Default, V2DObjectBehaviorFlags.Movable);
			    // The top view fills the solid outline with the material's fill style.
			    InsertSolid2DRep(viewMan, new LineProperties(), BeamProps.Material.FillStyle);
			}

            // In section view a vertical line runs from the insertion point up by Height.
            if (viewMan is ViewManSection) {
                viewMan.InsertLineSegment(this, position, new Vector3(position.x, position.y, position.z + BeamProps.Height), LineProperties.Default,
                    V2DObjectBehaviorFlags.Default);
                // The section outline is drawn without hatching.
                InsertSolid2DRep(viewMan, new LineProperties(), HatchFillProperties.Empty);
            }
	    }

	    #endregion

        public override ISceneNode GetVisualizationObject()
        {

            // This is checked before the base call, so UpdateVisualizationObject runs only on the
            // call that finds no visualization object yet.
            bool initVisu = visualizationObject == null;
            ISceneNode visuRoot = base.GetVisualizationObject();

            if (initVisu)
            {
                UpdateVisualizationObject();
            }

            return visuRoot;
        }

        private void CreateMeasureIntersectionLines() {
            measureIntersectionLines.Clear();
            BaseWoodenBeamProperties props = BeamProps;

            if (props ==null) {
                return;
            }

            // The bottom and top rectangles are built from Width and Depth at z 0 and z Height and
            // are then moved by the transformation. Their edges and the lines joining matching
            // corners form the measure lines.
            Poly3 rec0 = Poly3.CreateShapeRectangular(props.Width, props.Depth, 0);
            rec0.Transform(transformation.Matrix);

            Poly3 rec1 = Poly3.CreateShapeRectangular(props.Width, props.Depth, props.Height);
            rec1.Transform(transformation.Matrix);
            measureIntersectionLines.AddRange(rec0.GetEdges());
            measureIntersectionLines.AddRange(rec1.GetEdges());

            // Corners are paired by index only when both rectangles have the same point count.
            if (rec0.PointCount == rec1.PointCount) {
                for (int i = 0; i < rec0.PointCount; i++) {
                    measureIntersectionLines.Add(new Line3(rec0.Points[i], rec1.Points[i]));
                }
            }
        }

        private void CreateAnchorPoints() {
            anchorPoints.Clear();
            BaseWoodenBeamProperties props = BeamProps;

            if (props == null) {
                return;
            }

            // Only sill plates get anchor points: the corners of the bottom and top rectangles.
            // The other listed types get none, and any unlisted type throws.
            switch (props.TimberFramePartType) {
                case TimberFramePartType.SillPlate:
                    Poly3 rec0 = Poly3.CreateShapeRectangular(props.Width, props.Depth, 0);
                    rec0.Transform(transformation.Matrix);
                    anchorPoints.AddRange(rec0.Points);

                    Poly3 rec1 = Poly3.CreateShapeRectangular(props.Width, props.Depth, props.Height);
                    rec1.Transform(transformation.Matrix);
                    anchorPoints.AddRange(rec1.Points);
                    break;
                case TimberFramePartType.BottomPlate:
                case TimberFramePartType.Stud:
                case TimberFramePartType.TopPlate:
                case TimberFramePartType.Nogging:
                case TimberFramePartType.Replacement:
                case TimberFramePartType.AdditionalWood:
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        #region Anchor Points

        public Vector3List AnchorPoints
        {
            get { return anchorPoints; }
        }

        public bool IsObjectContainer
        {
            get { return false; }
        }

        #endregion

        #region IMeasureIntersectionLinesProvider

        public Line3List MeasureIntersectionLines
        {
            get { return measureIntersectionLines; }
        }

        #endregion

        #region Berechnete Properties

        public double Height
        {
            get { return BeamProps.Height; }
            set { BeamProps.Height = value; }
        }

        public double Width
        {
            get { return BeamProps.Width; }
            set { BeamProps.Width = value; }
        }

        public double Depth
        {
            get { return BeamProps.Depth; }
            set { BeamProps.Depth = value; }
        }

        #endregion

        /// <summary>
        /// The property object is looked up by type in objectProps on every access, and the result
        /// can be null.
        /// </summary>
        public BaseWoodenBeamProperties BeamProps {
            get { return base.objectProps.GetTypedObject(typeof(BaseWoodenBeamProperties), true) as BaseWoodenBeamProperties; }
        }

        public sealed override void ConstructSolidGeometry() {

            // If BuildSolid returns null because the properties are missing, the method returns
            // before the anchor points, measure lines and hull are refreshed.
            base.ClearSolidGeometry();

            var sld = BuildSolid(false);
            if (sld == null) {
                return;
            }
            sld.MaterialInfo = BeamProps.Material;
            solids.Add(sld);

            CreateAnchorPoints();

            CreateMeasureIntersectionLines();

            CreateHullSolid();
        }

        public override void OnReconstructSolidGeometry() {
            base.OnReconstructSolidGeometry();
            ConstructSolidGeometry();
        }

        /// <summary>
        /// No modification is allowed to change the beam.
        /// </summary>
        public override bool IsMutableBy(Modifications modification) {
            return false;
        }

        public override void OnReconstructReferences() {
            base.OnReconstructReferences();
            // After references are restored, the material's visu materials are instantiated again
            // and copied into visualizationMaterials.
            BeamProps.Materials.InstantiateVisuMaterials(true);
            BeamProps.Materials.UpdateVisuMaterials(visualizationMaterials);
        }


        /// <summary>
        /// The hull is built from the same box without material indices. It is disposed and
        /// replaced on every rebuild and never added to solids.
        /// </summary>
        private Solid hullSolid;

        private void CreateHullSolid() {
            hullSolid?.Dispose();
            hullSolid = BuildSolid(true);
        }


        /// <summary>
        /// The box is built at the local origin. The translation by half of the first two sizes
        /// centers it on local x and y, leaving z from 0 upward, and the transformation is applied
        /// last. For a horizontal member with Height 2.4 and Depth 0.1, this gives x from -1.2 to
        /// 1.2 and y from -0.05 to 0.05 before transformation.
        /// </summary>
        protected virtual Solid BuildSolid(bool hull) {
            var solid = new Solid();

            BaseWoodenBeamProperties beamProp = BeamProps;
            
            if (beamProp ==null) {
                return null;
            }

            // The material solid passes this visu material index for the box faces, and the hull
            // passes none.
            int material = beamProp.Material.VisuMaterialIndex;
            // FacesPolys is cleared on every build, including the hull build.
            FacesPolys.Clear();
            switch (BeamProps.TimberFramePartType) {
                case TimberFramePartType.SillPlate:
                case TimberFramePartType.BottomPlate:
                case TimberFramePartType.TopPlate:
                case TimberFramePartType.Nogging:
                case TimberFramePartType.Replacement:
                case TimberFramePartType.AdditionalWood:
                    if (hull) {
                        solid.Box(new Vector3(beamProp.Height, beamProp.Depth, beamProp.Width));
                        solid.Translate(-0.5*beamProp.Height, -0.5*beamProp.Depth, 0);
                        }
                    else {
                        solid.Box(new Vector3(beamProp.Height, beamProp.Depth, beamProp.Width), material, material, material);
                        solid.Translate(-0.5 * beamProp.Height, -0.5 * beamProp.Depth, 0);
                        }
                    break;
                // Studs stand upright, with Height along z. The material solid and the hull both
                // use |Height|, so a negative height still builds matching boxes.
                case TimberFramePartType.Stud:
                    if (hull) {
                        solid.Box(new Vector3(beamProp.Width, beamProp.Depth, beamProp.Height.Abs()));
                        solid.Translate(-0.5 * beamProp.Width, -0.5 * beamProp.Depth, 0);
                        }
                    else {
                        solid.Box(new Vector3(beamProp.Width, beamProp.Depth, beamProp.Height.Abs()), material, material, material);
                        solid.Translate(-0.5 * beamProp.Width, -0.5 * beamProp.Depth, 0);
                    }
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            solid.Transform(transformation.Matrix);

            return solid;

        }

        #region AreaProvider

        /// <summary>
        /// Sums the volume of each solid in solids, so the hull is not counted. The options are not
        /// used.
        /// </summary>
        public double GetVolume(params object[] options)
		{
			double temp = 0;
			foreach (Solid sli in this.solids)
			{
				temp += sli.Volume();
			}
			return temp;
		}

		public VolumeResult GetVolumeResult(params object[] options)
		{
			// All solids are merged into one new solid, and the result is created from it.
			Solid sl = new Solid();
			foreach (Solid sli in this.solids)
			{
				Solid.Merge(sli, sl);
			}
			
			
			return FormulaCreator.CreateVolumeResult(sl);
		}

		#endregion
	}
}
