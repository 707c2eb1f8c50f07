/*
 * Represents one horizontal member of a facade grid and, when profiles are enabled, builds one
 * profile solid per field border. The profile section is stretched to the facade thickness plus
 * 0.002, turned, moved to the border start and centered at z = 0. It is then swept along local X
 * by the border length. Unlike the column, the solids are placed with the transformation of the
 * field array's parent rather than with this element's own. The 2D top view is skipped and field
 * updates are an empty override.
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

namespace Torvolio.CaltaRa.Elements.Wall.FacadeGrid
{
    /// <summary>
    /// Class for curtainwall rows.
    /// </summary>
    [Serializable]
    public class FacadeWallRowElement : BaseGridRowElement
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallRowElement"/> class.
        /// </summary>
        /// <param name="doc">The document.</param>
        /// <param name="propsList">The row properties.</param>
        /// <param name="orientation">The orientation.</param>
        /// <param name="row">The row.</param>
        public FacadeWallRowElement(Document doc, BasePropertiesCollList propsList, GridOrientation orientation, GridRowBase row)
            : base(doc, propsList, orientation, row)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallRowElement"/> class.
        /// </summary>
        /// <param name="source">The source.</param>
        public FacadeWallRowElement(FacadeWallRowElement source)
            : base(source)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallRowElement"/> class.
        /// </summary>
        /// <param name="info">The info.</param>
        /// <param name="context">The context.</param>
        protected FacadeWallRowElement(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Undo snapshots and ordinary clones both use the copy constructor.
        /// </summary>
        public override object CloneUndo()
        {
            return new FacadeWallRowElement(this);
        }

        public override object Clone()
        {
            return new FacadeWallRowElement(this);
        }

        #endregion

        /// <summary>
        /// Base geometry comes first; profile solids are appended to the same solids list.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            base.ConstructSolidGeometry();
            var parent = this.Parent as FacadeWallGridElement;
            // The 0.1 fallback applies when the parent is not a FacadeWallGridElement.
            var thickness = 0.1;
            if (parent != null)
            {
                thickness = parent.FacadeProps.Thickness;
            }
            // Requires properties, a horizontal profile file name, profile creation switched on
            // and a loaded ProfileH; SetProfiles assigns the latter two.
            if (this.Props != null && !string.IsNullOrEmpty(this.Props.ProfileFileH) && this.Props.CreateProfiles && ProfileH != null)
            {
                foreach (Line3 fieldBorder in this.fieldArray.FieldBorders)
                {
                    Solid solid1 = new Solid();
                    Poly3 profile1Poly3 = ProfileH.GetPoly3(true, WindingRule.AllWindingRules);
                    // Only Y is scaled so the flat height becomes the thickness plus 0.002. For
                    // example, thickness 0.2 and FlatHeight 0.05 give a factor of 4.04 and a
                    // height of 0.202.
                    profile1Poly3.Scale(1, (0.002 + thickness) / profile1Poly3.FlatHeight, 1);
                    // The quarter turn about Z uses the profile's center before translation, and
                    // the quarter turn about Y uses its center after it. That keeps the profile at
                    // the border start while it is oriented.
                    profile1Poly3.Rotate(profile1Poly3.GetCenter(), Vector3.unitZ, Math.PI / 2);
                    profile1Poly3.Translate(fieldBorder.p1);
                    profile1Poly3.Rotate(profile1Poly3.GetCenter(), Vector3.unitY, Math.PI / 2);
                    // Shifts the profile so its center sits at z = 0.
                    profile1Poly3.Translate(0, 0, -profile1Poly3.GetCenter().z);
                    // Extrudes along local +X by the border length, so a border 1.8 long yields a
                    // member 1.8 long.
                    solid1.Sweep(profile1Poly3, new Vector3(fieldBorder.Length, 0, 0), 1, 1, 1);
                    solids.Add(solid1);
                    // Placed with the field array parent's transformation, whereas columns use
                    // their own transformation matrix.
                    solid1.Transform(fieldArray.Parent.Transformation.Matrix);
                }
            }
        }

        /// <summary>
        /// Insert 2D representation to document.
        /// </summary>
        /// <param name="viewMan">ViewManager object</param>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // Rows draw nothing in plan views; other views use the base 2D output.
            if (viewMan is ViewManTopView)
            {
                return;
            }
            base.Insert2DRep(viewMan);
        }

        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            // Only forwards to the base handler.
            base.OnAppliedData(eventArgs);
        }

        #region Update

        /// <summary>
        /// Deliberately empty; SetProfiles calls it right after assigning ProfileH, but no base
        /// field update runs.
        /// </summary>
        public override void UpdateFields()
        {
        }

        #endregion

        #region Post Deserialization IRefs

        public override void OnReconstructReferences()
        {
            // Only forwards, so reference reconstruction after loading is unchanged for rows.
            base.OnReconstructReferences();
        }
        #endregion
    }
}
