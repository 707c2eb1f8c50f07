/*
 * Holds the settings for a fold and builds it as a swept solid around an opening outline.
 * BuildFold maps OpeningPoly into its own plane and flattens it to 2D. It then offsets the outline
 * by Overlap plus half the Width and sweeps Profile along it. Finally it maps the solid back to
 * world space, refills FoldRep2D with the solid's face polygons and returns a visualization node.
 * Serialization is by name, and copying duplicates the profile, outline and texture transform.
 * Material and FoldRep2D are neither serialized nor copied.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Materials;

namespace Torvolio.CaltaRa.Elements.Openings
{
    [Serializable]
    public class FoldSettings : ISerializable, ICopyable<FoldSettings>
    {
        /// <summary>
        /// Cross-section swept along the fold path; the default constructor makes it a Width ×
        /// Depth rectangle centred on the origin.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strSurface", AssignablePropertyType.Material)]
        public Profile2 Profile { get; set; }

        [AssignableProperty(typeof(ResourceHelper), "strFoldRotating", AssignablePropertyType.Boolean)]
        public bool IsRotating { get; set; }

        /// <summary>
        /// Besides sizing the default profile, half of it is added to the outward offset of the
        /// sweep path in BuildFold.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strWidth", AssignablePropertyType.Boolean)]
        public double Width { get; set; }

        [AssignableProperty(typeof(ResourceHelper), "strThickness", AssignablePropertyType.Boolean)]
        public double Depth { get; set; }

        [AssignableProperty(typeof(ResourceHelper), "strDistanceToOpening", AssignablePropertyType.Material)]
        public double Overlap { get; set; }

        /// <summary>
        /// 3D outline of the opening; BuildFold works on a copy and leaves this polygon untouched.
        /// </summary>
        public Poly3 OpeningPoly { get; set; }

        [AssignableProperty(typeof(ResourceHelper), "strFolds", AssignablePropertyType.Boolean)]
        public bool Create { get; set; }

        /// <summary>
        /// BuildFold reads Material.VisuMaterial, so it must be assigned before that call; no
        /// constructor sets it.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strMaterial", AssignablePropertyType.Material)]
        public AECMaterial Material { get; set; }

        [AssignableProperty(typeof(ResourceHelper), "strTextureTransform", AssignablePropertyType.Material)]
        public Transform3D TextureTransform { get; set; }

        /// <summary>
        /// Refilled on every BuildFold call and empty until then.
        /// </summary>
        public Poly2ExList FoldRep2D { get; private set; }

        /// <summary>
        /// Only keys present in the stream are read. Missing entries leave properties at their type
        /// defaults, including null for Profile, OpeningPoly and TextureTransform, unlike the
        /// parameterless constructor.
        /// </summary>
        public FoldSettings(SerializationInfo info, StreamingContext context)
        {
            SerializationInfoEnumerator e = info.GetEnumerator();
            while (e.MoveNext())
            {
                switch (e.Name)
                {
                    case "Profile":
                        Profile = (Profile2)info.GetValue("Profile", typeof(Profile2));
                        break;
                    case "IsRotating":
                        IsRotating = info.GetBoolean("IsRotating");
                        break;
                    case "Width":
                        Width = info.GetDouble("Width");
                        break;
                    case "Overlap":
                        Overlap = info.GetDouble("Overlap");
                        break;
                    case "Create":
                        Create = info.GetBoolean("Create");
                        break;
                    case "OpeningPoly":
                        OpeningPoly = (Poly3)info.GetValue("OpeningPoly", typeof(Poly3));
                        break;
                    case "TextureTransform":
                        TextureTransform = (Transform3D)info.GetValue("TextureTransform", typeof(Transform3D));
                        break;
                    case "Depth":
                        Depth = info.GetDouble("Depth");
                        break;
                }
            }
            FoldRep2D = new();
        }


        /// <summary>
        /// Width and Depth must be set before CreateDefaultShape, which reads them.
        /// </summary>
        public FoldSettings()
        {
            Width = 0.15;
            Depth = 0.02;
            OpeningPoly = new();
            TextureTransform = new();
            CreateDefaultShape();
            FoldRep2D = new();
        }

        /// <summary>
        /// With the defaults the rectangle spans (−0.075, −0.01) to (0.075, 0.01).
        /// </summary>
        private void CreateDefaultShape()
        {
            var poly = new Poly2();

            poly.Points.Add(new(-Width / 2, -Depth / 2));
            poly.Points.Add(new(Width / 2, -Depth / 2));
            poly.Points.Add(new(Width / 2, Depth / 2));
            poly.Points.Add(new(-Width / 2, Depth / 2));

            Profile = new(poly);
        }

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("Profile", Profile);
            info.AddValue("IsRotating", IsRotating);
            info.AddValue("Width", Width);
            info.AddValue("Overlap", Overlap);
            info.AddValue("Create", Create);
            info.AddValue("OpeningPoly", OpeningPoly);
            info.AddValue("TextureTransform", TextureTransform);
            info.AddValue("Depth", Depth);
        }

        public ISceneNode BuildFold(double offsetZ, int matID, bool isDoor = false)
        {
            var csgTree = new CySolid.Csg.CsgTree(CySolid.Csg.PrimitiveType.Sweep);
            var csgSweepNode = csgTree.Root as CySolid.Csg.CsgNodeSweep;
            csgSweepNode.ValidatePath();

            // This transforms a copy of OpeningPoly into its plane's frame; the solid and node are
            // later mapped back with the inverse of this matrix.
            var inverse = OpeningPoly.GetPolygonPlane().CreateInverseMatrix();
            var opening = new Poly3(OpeningPoly);
            opening.Transform(inverse);

            if (isDoor)
            {
                // Doors turn the flattened outline 180° about its centre before the path is made.
                opening.Rotate(opening.GetCenter(), Vector3.unitZ, Math.PI);
            }

            var poly = new Poly2(opening, Util.AxisType.Z);

            // Closedness follows IsRotating; it is reassigned after Inflate so the swept path has
            // it when built.
            poly.Closed = IsRotating;

            // With Overlap 0.02 and Width 0.15 the path lies 0.095 outside the outline.
            poly.Inflate(Overlap + (Width / 2));

            poly.Closed = IsRotating;

            var foldPoly = new Poly3(poly);

            csgSweepNode.Path.CopyValuesFrom(new Poly3(foldPoly));
            csgSweepNode.Planes.Clear();

            var plane = foldPoly.GetPolygonPlane();

            // One plane per path segment: 4 points give 4 planes when closed and 3 when open.
            for (int i = poly.Closed ? poly.PointCount : poly.PointCount - 1; i-- > 0;)
                csgSweepNode.Planes.Add(plane);

            csgSweepNode.Profile.CopyValuesFrom(Profile);

            var root = csgTree.Root;

            var list = new Transform3DList
            {
                TextureTransform
            };

            var solid = root.ComputeSolid(list);
            solid.SetMaterialID(0);
            // The solid is lifted by Depth/2 plus offsetZ in the flat frame and then returned to
            // world space.
            solid.Translate(0, 0, (Depth / 2) + offsetZ);
            solid.Transform(inverse.Inverse());

            // The 2D representation is replaced with the faces of this build, not added to the
            // previous one.
            FoldRep2D.Clear();

            foreach (var poly3 in solid.FacesPolys())
            {
                FoldRep2D.Add(new Poly2Ex(poly3));
            }

            solid.GetBounds();

            var baseSolidProps = Application.BaseProps.FindBasePropertiesList(typeof(BaseSolidConstruction), 9);

            var solidInfo = csgTree.Root.SolidInfo;
            var mats = new CyVisu.Collections.MaterialList
            {
                Material.VisuMaterial
            };
            var node = solidInfo.GetVisualizationObject(mats);

            // Repeats the lift and back-mapping applied to the solid, so the node and FoldRep2D
            // line up.
            var matrix = new Matrix4();
            matrix.PostTranslate(new(0, 0, (Depth / 2) + offsetZ));
            matrix.PostConcat(inverse.Inverse());

            node.TransformControl.SetTransform(matrix);
            node.Moveable = false;

            node.SolidMaterialIndex = matID;

            return node;
        }

        /// <summary>
        /// Profile and TextureTransform are copied into the destination's existing objects, so both
        /// must be non-null there. OpeningPoly is replaced by a new copy, and Material and
        /// FoldRep2D are left as they are.
        /// </summary>
        public void CopyValuesTo(FoldSettings destination)
        {
            destination.Profile.CopyValuesFrom(Profile);
            destination.IsRotating = IsRotating;
            destination.Width = Width;
            destination.Overlap = Overlap;
            destination.OpeningPoly = new(OpeningPoly);
            destination.Create = Create;
            destination.TextureTransform.CopyValuesFrom(TextureTransform);
            destination.Depth = Depth;
        }

        public void CopyValuesFrom(FoldSettings source)
        {
            source.CopyValuesTo(this);
        }
    }
}
