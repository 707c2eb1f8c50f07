/*
 * Represents one vertical member of a facade grid and, when profiles are enabled, builds one
 * extruded profile solid per field border. ConstructSolidGeometry depends on Props and ProfileV
 * being set beforehand; FacadeWallGridElement.SetProfiles and GetVisualizationObject assign them
 * before asking a column to rebuild. The profile cross-section is stretched so its flat height
 * equals the parent facade's thickness. The profile is moved to the start point of each border and
 * swept upward along local Y by that border's length. The result is then placed with this
 * element's transformation matrix. Columns draw nothing in the 2D top view, and the field update
 * step is an empty override.
 */
using System; using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CaltaRa.Elements.Surfaces;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Grids;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath; using static Torvolio.CyMath.Util;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CySolid;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.Wall.FacadeGrid
{
    /// <summary>
    /// Class for curtainwall columns.
    /// </summary>
    [Serializable]
    public class FacadeWallColumnElement : BaseGridColumnElement, ISurfaceAreaDisplayElement
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallColumnElement"/> class.
        /// </summary>
        /// <param name="doc">The document.</param>
        /// <param name="props">The column properties.</param>
        /// <param name="orientation">The orientation.</param>
        /// <param name="row">The row.</param>
        public FacadeWallColumnElement(Document doc, BasePropertiesCollList props, GridOrientation orientation, GridColumnBase row)
            : base(doc, props, orientation, row)
        {
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallColumnElement"/> class.
        /// </summary>
        /// <param name="source">The source.</param>
        public FacadeWallColumnElement(FacadeWallColumnElement source)
            : base(source)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallColumnElement"/> class.
        /// </summary>
        /// <param name="info">The info.</param>
        /// <param name="context">The context.</param>
        protected FacadeWallColumnElement(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Undo snapshots and ordinary clones both go through the copy constructor, so they carry
        /// the same state.
        /// </summary>
        public override object CloneUndo()
        {
            return new FacadeWallColumnElement(this);
        }

        public override object Clone()
        {
            return new FacadeWallColumnElement(this);
        }

        #endregion

        /// <summary>
        /// The base geometry is built first; profile solids are only appended to the same solids
        /// list afterwards.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            base.ConstructSolidGeometry();
            var props = Props;
            var parent = this.Parent as FacadeWallGridElement;
            // If the parent is not a FacadeWallGridElement, a fixed 0.1 thickness is used instead
            // of the facade's thickness.
            var thickness = parent != null ? parent.FacadeProps.Thickness : 0.1;

            // All four conditions must hold: properties present, a vertical profile file named,
            // profile creation switched on, and a loaded ProfileV. Otherwise the column keeps only
            // its base geometry.
            if (props != null && !string.IsNullOrEmpty(props.ProfileFileV) && props.CreateProfiles && this.ProfileV != null)
            {
                foreach (var fieldBorder in this.fieldArray.FieldBorders)
                {
                    // The profile outline is fetched per border before being scaled, rotated and
                    // moved to that border's start.
                    var profile1Poly3 = ProfileV.GetPoly3(true, WindingRule.AllWindingRules);
                    // Only Y is scaled, so the flat height matches the facade thickness; for
                    // example, thickness 0.2 and FlatHeight 0.05 give a factor of 4 and a height
                    // of 0.2.
                    profile1Poly3.Scale(1, thickness / profile1Poly3.FlatHeight, 1);
                    // A quarter turn about X around the profile's own center turns the flat
                    // section so it can be extruded along Y.
                    profile1Poly3.Rotate(profile1Poly3.GetCenter(), Vector3.unitX, Math.PI / 2);

                    var solid = new Solid();
                    profile1Poly3.Translate(fieldBorder.p1);
                    // The extrusion runs along local +Y by the border length, so a border 2.5 long
                    // yields a member 2.5 tall starting at p1.
                    solid.Sweep(profile1Poly3, new Vector3(0, fieldBorder.Length, 0), 0, 0, 0);
                    this.solids.Add(solid);
                    // Border coordinates are grid-local, so the solid is mapped into place with
                    // this column's transformation matrix.
                    solid.Transform(this.transformation.Matrix);
                }
            }
        }

        /// <summary>
        /// Insert 2D representation to document.
        /// </summary>
        /// <param name="viewMan">ViewManager object</param>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // Columns contribute nothing to plan views; every other view falls through to the base
            // 2D output.
            if (viewMan is ViewManTopView)
            {
                return;
            }
            base.Insert2DRep(viewMan);
        }

        #region Update

        /// <summary>
        /// Deliberately empty, so the base field update does not run; SetProfiles still calls it
        /// right after assigning ProfileV.
        /// </summary>
        public override void UpdateFields()
        {
        }

        #endregion

        #region Post Deserialization IRefs

        /// <summary>
        /// Only forwards to the base, so reference reconstruction after loading is unchanged for
        /// columns.
        /// </summary>
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
        }

        #endregion
    }
}
