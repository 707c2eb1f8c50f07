/*
 * Models a timber frame part as an AEC element whose shape is one box solid, built from its width,
 * depth and height and placed by the element's transformation. The main constructor clones the
 * given properties, copies the transform and materials and attaches the beam to a wall before it
 * builds the geometry. ConstructSolidGeometry rebuilds the solid, anchor points, measure lines and
 * a hull without material indices, in that order, and runs again when solid geometry is
 * reconstructed. The box's orientation depends on the part type, with studs standing upright. Plan
 * and section views draw the solid's 2D outline, and volume queries sum or merge the built solids.
 */
using System;
using Brivelin.CyCore;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CySolid;
using Brivelin.CyVisu.Public;
using System.Collections;
using System.Runtime.Serialization;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Hatchures;
using Brivelin.CyCore.Quantities;
using Brivelin.CyCore.V2D;
using Brivelin.CyAEC.Elements.TimberConstruction;
using Brivelin.CyAEC.Resources;
using Brivelin.CyGUI.Drawing;

namespace Brivelin.CyAEC.Elements
{
    [Serializable]
    public class BaseWoodenBeam : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IVolumeProvider
    {
        private Solid solidHull;
        protected readonly Line3List measureIntersectionLines = new Line3List();
        protected readonly Vector3List anchorPoints = new Vector3List();

        public BaseWoodenBeam(Document doc, BaseWoodenBeamProperties beamProperties, Transform3D transform3D,
            BaseWall baseWall) : base(doc)
        {
            // The properties are cloned so the beam does not share the caller's object; they must
            // be in objectProps and the transform copied before ConstructSolidGeometry, which
            // reads both through BeamProps and transformation.
            var beamProps = (BaseWoodenBeamProperties) beamProperties.Clone();
            objectProps.Add(beamProps);
            
            transformation.CopyValuesFrom(transform3D);

            beamProps.Materials.CloneOrInstantiateVisuMaterials();
            beamProps.Material.UpdateVisuMaterials(visualizationMaterials);
            Parent = baseWall;
            ConstructSolidGeometry();
        }

        /// <summary>
        /// No geometry is built here.
        /// </summary>
        public BaseWoodenBeam(BaseWoodenBeam source)
            : base(source)
        {
        }

        public BaseWoodenBeam(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        public override string DialogTitle { get; } = Strings.strWall;

        public override object CloneUndo()
        {
            var castClone = new BaseWoodenBeam(this);
            return castClone;
        }

        /// <summary>
        /// Unlike CloneUndo, this copy gets a new GUID so it can exist beside the original; undo
        /// copies keep the original identity.
        /// </summary>
        public override object Clone()
        {
            var castClone = new BaseWoodenBeam(this);
            castClone.objectGuid = Guid.NewGuid();
            return castClone;
        }

        /// <summary>
        /// Returns the parent's properties rather than the beam's own, deep-copied or cloned as
        /// requested.
        /// </summary>
        public override IList GetDataFromObject(bool deepCopyDataObjects)
        {
            return deepCopyDataObjects ? Parent.Properties.Copy() : (BasePropertiesCollList) Parent.Properties.Clone();
        }

        #region 2DRepresentation

        public override void Insert2DRep(ViewMan2D viewMan)
        {
            if (IsInvisibleByMutator())
                return;

            // The beam's reference point is the translation part of its transformation.
            var refPoint = transformation.ExtractTranslate();

            // Top views add a point that stays selectable plus the solid's outline filled with the
            // material's style; sections add a segment from the reference point up by Height along
            // world z and an unfilled outline.
            if (viewMan is ViewManTopView)
            {
                viewMan.InsertPoint(this, refPoint, MarkerProperties.Default, V2DObjectBehaviorFlags.SelectableAlways);
                InsertSolid2DRep(viewMan, new LineProperties(), BeamProps.Material.FillStyle);
            }
            else if (viewMan is ViewManSection)
            {
                viewMan.InsertLineSegment(this, refPoint,
                    new Vector3(refPoint.x, refPoint.y, refPoint.z + BeamProps.Height), LineProperties.Default);
                InsertSolid2DRep(viewMan, new LineProperties(), HatchFillProperties.Empty);
            }
        }

        #endregion

        public override ISceneNode GetVisualizationObject()
        {
            // Checked before the base call creates the node, so UpdateVisualizationObject runs
            // only when the node is first made.
            var update = visualizationObject == null;
            var result = base.GetVisualizationObject();
            if (update)
                UpdateVisualizationObject();
            return result;
        }

        /// <summary>
        /// Sealed, so subclasses change the beam's shape through BuildSolid instead.
        /// </summary>
        public sealed override void ConstructSolidGeometry()
        {
            ClearSolidGeometry();

            var sol = BuildSolid(false);
            // Without properties no solid is built and the method returns, leaving anchor points,
            // measure lines and hull as they were.
            if (sol == null) return;
            
            sol.MaterialInfo = BeamProps.Material;
            solids.Add(sol);
            
            // Anchor points, measure lines and hull are rebuilt only after the solid, each from
            // the current properties and transformation.
            ConstructAnchorPoints();
            CreateIntersectionLines();
            BuildHullSolid();
        }

        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            ConstructSolidGeometry();
        }

        public override bool IsMutableBy(Modifications modification)
        {
            return false;
        }

        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
            // After loading, the visualization materials are instantiated again and written into
            // visualizationMaterials.
            BeamProps.Materials.InstantiateVisuMaterials(true);
            BeamProps.Materials.UpdateVisuMaterials(visualizationMaterials);
        }

        #region Properties

        public Vector3List AnchorPoints => anchorPoints;
        public bool IsObjectContainer => false;

        public Line3List MeasureIntersectionLines => measureIntersectionLines;

        /// <summary>
        /// The dimension setters write straight into the properties; nothing here rebuilds the
        /// solid, so ConstructSolidGeometry has to run for a change to show.
        /// </summary>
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

        public BaseWoodenBeamProperties BeamProps
        {
            get
            {
                // Null when objectProps holds no BaseWoodenBeamProperties, which the build methods
                // check for.
                return objectProps.GetTypedObject(typeof(BaseWoodenBeamProperties), true) as
                    BaseWoodenBeamProperties;
            }
        }

        #endregion

        #region Het private buildmethoden

        /// <summary>
        /// Two Width by Depth outlines, made with 0 and with Height as third argument, are placed
        /// in world space. The lines are the edges of both outlines plus, when their point counts
        /// match, one line joining each pair of matching points, so n points each give both
        /// outlines' edges and n connecting lines.
        /// </summary>
        private void CreateIntersectionLines()
        {
            measureIntersectionLines.Clear();

            var beamProps = BeamProps;
            if (beamProps == null)
                return;
            var border = Poly3.CreateShapeRectangular(beamProps.Width, beamProps.Depth, 0);
            border.Transform(transformation.Matrix);

            var borderCopy = Poly3.CreateShapeRectangular(beamProps.Width, beamProps.Depth, beamProps.Height);
            borderCopy.Transform(transformation.Matrix);
            measureIntersectionLines.AddRange(border.GetEdges());
            measureIntersectionLines.AddRange(borderCopy.GetEdges());
            if (border.PointCount == borderCopy.PointCount)
            {
                for (var i = 0; i < border.PointCount; i++)
                    measureIntersectionLines.Add(new Line3(border.Points[i], borderCopy.Points[i]));
            }
        }

        /// <summary>
        /// Only sill plates get anchor points, the points of both outlines; the other listed types
        /// get none, and an unlisted part type throws ArgumentOutOfRangeException out of
        /// ConstructSolidGeometry.
        /// </summary>
        private void ConstructAnchorPoints()
        {
            anchorPoints.Clear();

            var beamProps = BeamProps;
            if (beamProps == null)
                return;
            
            switch (beamProps.TimberFramePartType)
            {
                case TimberFramePartType.SillPlate:
                    var border = Poly3.CreateShapeRectangular(beamProps.Width, beamProps.Depth, 0);
                    border.Transform(transformation.Matrix);
                    anchorPoints.AddRange(border.Points);
                    var borderCopy = Poly3.CreateShapeRectangular(beamProps.Width, beamProps.Depth, beamProps.Height);
                    borderCopy.Transform(transformation.Matrix);
                    anchorPoints.AddRange(borderCopy.Points);
                    break;
                case TimberFramePartType.BottomPlate:
                    break;
                case TimberFramePartType.Stud:
                    break;
                case TimberFramePartType.TopPlate:
                    break;
                case TimberFramePartType.Nogging:
                    break;
                case TimberFramePartType.Replacement:
                    break;
                case TimberFramePartType.AdditionalWood:
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Returns null when there are no properties; hull solids are built without material
        /// indices, and the visible solid uses the material's visualization index.
        /// </summary>
        protected virtual Solid BuildSolid(bool hull)
        {
            var beamSolid = new Solid();
            var beamProps = BeamProps;
            if (beamProps == null)
                return null;
            var mat = beamProps.Material.VisuMaterialIndex;
            FacesPolys.Clear();
            switch (BeamProps.TimberFramePartType)
            {
                // These parts lie along local x: the box is Height by Depth by Width, centred on x
                // and y and starting at z 0, so Height 4 and Depth 0.1 span x from -2 to 2 and y
                // from -0.05 to 0.05.
                case TimberFramePartType.SillPlate:
                case TimberFramePartType.BottomPlate:
                case TimberFramePartType.TopPlate:
                case TimberFramePartType.Nogging:
                case TimberFramePartType.Replacement:
                case TimberFramePartType.AdditionalWood:
                    if (hull)
                    {
                        beamSolid.Box(new Vector3(beamProps.Height, beamProps.Depth, beamProps.Width));
                        beamSolid.Translate(-0.5 * beamProps.Height, -0.5 * beamProps.Depth, 0);
                    }
                    else
                    {
                        beamSolid.Box(new Vector3(beamProps.Height, beamProps.Depth, beamProps.Width), mat, mat, mat);
                        beamSolid.Translate(-0.5 * beamProps.Height, -0.5 * beamProps.Depth, 0);
                    }
                    break;
                // Studs stand upright, with Height along local z. The solid and the hull both use
                // the absolute height.
                case TimberFramePartType.Stud:
                    if (hull)
                    {
                        // A negative Height such as -2.5 still gives a box from z 0 up to 2.5,
                        // centred on x and y.
                        beamSolid.Box(new Vector3(beamProps.Width, beamProps.Depth, Util.Abs(beamProps.Height)));
                        beamSolid.Translate(-0.5 * beamProps.Width, -0.5 * beamProps.Depth, 0);
                    }
                    else
                    {
                        beamSolid.Box(
                            new Vector3(beamProps.Width, beamProps.Depth, Util.Abs(beamProps.Height)), mat, mat, mat);
                        beamSolid.Translate(-0.5 * beamProps.Width, -0.5 * beamProps.Depth, 0);
                    }
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }        
            // The box is built in local coordinates and only then moved into world space by the
            // transformation.
            beamSolid.Transform(transformation.Matrix);
            beamSolid.Volume();
            return beamSolid;
        }

        private void BuildHullSolid()
        {
            // The previous hull is disposed before it is replaced.
            solidHull?.Dispose();
            solidHull = BuildSolid(true);
        }

        /// <summary>
        /// Sums the volume of every built solid; the options are ignored, and a beam with no solids
        /// gives 0.
        /// </summary>
        public double GetVolume(params object[] options)
        {
            double volume = 0;
            foreach (Solid solid in solids)
            {
                volume += solid.Volume();
            }
            return volume;
        }

        public VolumeResult GetVolumeResult(params object[] options)
        {
            // Combines each solid with one temporary solid through Solid.Merge and builds the
            // formula result from that solid; the options are ignored.
            var solidTemp = new Solid();
            foreach (Solid solid in solids)
            {
                Solid.Merge(solid, solidTemp);
            }
            return FormulaCreator.CreateVolumeResult(solidTemp);
        }

        #endregion
    }
}
