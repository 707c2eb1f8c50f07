/*
 * Builds the solid geometry of one column of a facade grid. After the base construction, it sweeps
 * the loaded vertical profile along each of the column's field borders, scaled to the thickness of
 * the parent facade grid. The column draws nothing in top views, and its clones and undo copies
 * come from the copy constructor.
 */
using System;
using System.Runtime.Serialization;
using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyAEC.Elements.Pyramid;
using Brivelin.CyAEC.Elements.Slab;
using Brivelin.CyAEC.Elements.Surfaces;
using Brivelin.CyAEC.Elements.Wall;
using Brivelin.CyCore;
using Brivelin.CyCore.Grids;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Util;
using Brivelin.CySolid;
using Brivelin.PrilaZo;
using Brivelin.CyVisu.Public;

namespace Brivelin.CyAEC.Elements.Wall.FacadeGrid
{
    [Serializable]
    public class FacadeWallColumnElement : BaseGridColumnElement, ISurfaceAreaDisplayElement
    {
        public FacadeWallColumnElement(Document doc, BasePropertiesCollList props, GridOrientation orientation, GridColumnBase row) : base(doc, props, orientation, row)
        {
        }

        public FacadeWallColumnElement(FacadeWallColumnElement source) : base(source)
        {
        }

        protected FacadeWallColumnElement(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public override object CloneUndo()
        {
            return new FacadeWallColumnElement(this);
        }

        public override object Clone()
        {
            return new FacadeWallColumnElement(this);
        }

        /// <summary>
        /// Profile solids are added only when properties exist, ProfileFileV is set, CreateProfiles
        /// is true and ProfileV has been assigned. FacadeWallGridElement.DoProfileUpdate and
        /// GetVisualizationObject assign ProfileV and these flags before calling this method.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            base.ConstructSolidGeometry();
            BaseGridArrayElementProperties props = base.Props;
            FacadeWallGridElement facadeWallGridElement = base.Parent as FacadeWallGridElement;
            // A column whose Parent is not a FacadeWallGridElement, including a null parent, falls
            // back to a thickness of 0.1.
            double thickness = (facadeWallGridElement != null) ? facadeWallGridElement.FacadeProps.Thickness : 0.1;
            if (props != null && !string.IsNullOrEmpty(props.ProfileFileV) && props.CreateProfiles)
            {
                if (this.ProfileV != null)
                {
                    foreach (Line3 line in base.fieldArray.FieldBorders)
                    {
                        Poly3 poly = this.ProfileV.GetPoly3(true, WindingRule.Nonzero);
                        // Stretches only the profile's height so its flat height equals the facade
                        // thickness; for example, a profile 0.05 high with thickness 0.1 gets a Y
                        // scale of 2.
                        poly.Scale(1.0, thickness / poly.FlatHeight, 1.0);
                        poly.Rotate(poly.GetCenter(), Vector3.unitX, 1.5707963267948966);
                        Solid solid = new Solid();
                        // The profile is placed at the border's start point and swept along +Y for
                        // the border's length, so the swept piece follows the column's local Y
                        // direction.
                        poly.Translate(line.p1);
                        solid.Sweep(poly, new Vector3(0.0, line.Length, 0.0), 0, 0, 0);
                        this.solids.Add(solid);
                        // The solid is moved into place after it is added; the list holds the same
                        // instance, so the stored solid receives the transform too.
                        solid.Transform(this.transformation.Matrix);
                    }
                }
            }
        }

        /// <summary>
        /// Top views get no 2D representation of a column; every other view gets the base drawing.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            if (viewMan is ViewManTopView)
            {
                return;
            }
            base.Insert2DRep(viewMan);
        }

        /// <summary>
        /// Overrides the base field update with no action, so calls after ProfileV is assigned
        /// change no fields of a column.
        /// </summary>
        public override void UpdateFields()
        {
        }

        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
        }
    }
}
