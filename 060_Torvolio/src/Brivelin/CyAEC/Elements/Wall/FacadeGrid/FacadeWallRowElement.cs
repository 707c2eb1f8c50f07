using System;
using System.Linq;
using System.Runtime.Serialization;
using System.Security.Permissions;
using Brivelin.PrilaZo;
using Brivelin.CyCore;
using Brivelin.CyCore.Attributes;
using Brivelin.CyCore.Grids;
using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyAEC.Attributes;
using Brivelin.CyCore.Visitors;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo3D;
using Brivelin.CySolid;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.Drawing.GraphicsDevice;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.NamedViews;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Elements.Generic;
using Brivelin.CyAEC.Property.Profile;

namespace Brivelin.CyAEC.Elements.Wall.FacadeGrid
{
    /// <summary>
    /// Grid row element of a facade wall grid; besides the base row geometry it sweeps one profile
    /// solid along every field border of the row.
    /// </summary>
    [Serializable]
    public class FacadeWallRowElement : BaseGridRowElement
    {
        /// <summary>
        /// initializes a new instance of the <see cref="FacadeWallRowElement"/> class from passed parameters.
        /// </summary>
        /// <param name="doc">Document of this element.</param>
        /// <param name="propsList"><see cref="Brivelin.CyCore.Collections.BasePropertiesCollList">BCList</see> containing 
        /// <see cref="FacadeWallRowElementProperties"/> used in this element.</param>
        /// <param name="orientation">Orientation of this row element.</param>
        /// <param name="row">Row object used in this element.</param>
        public FacadeWallRowElement(Document doc, BasePropertiesCollList propsList, GridOrientation orientation, GridRowBase row)
            : base(doc, propsList, orientation, row)
        {
        }

        /// <summary>
        /// initializes a new instance of the <see cref="FacadeWallRowElement"/> class from passed parameters.
        /// </summary>
        /// <param name="source">Source element of type <see cref="FacadeWallRowElement"/> to copy values from.</param>
        public FacadeWallRowElement(FacadeWallRowElement source)
            : base(source)
        {
        }

        /// <summary>
        /// Deserialization constructor for a class.
        /// </summary>
        /// <param name="info">Serialization info object used to assgin values to input parameters.</param>
        /// <param name="context">Serialization context for streaming support.</param>
        protected FacadeWallRowElement(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Clones this instance for undo/redo operations.
        /// </summary>
        /// <returns>clone of this item object.</returns>
        public override object CloneUndo()
        {
            // Undo clones copy through the same copy constructor as Clone, so both keep the same
            // identity data from the base.
            return new FacadeWallRowElement(this);
        }

        ///<inheritdoc />
        public override object Clone()
        {
            return new FacadeWallRowElement(this);
        }

        /// <summary>
        /// Constructs the solid geometry.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            // Base geometry is built first so the profile solids below are added to the solids the
            // base has already produced.
            base.ConstructSolidGeometry();
            FacadeWallGridElement parent = this.Parent as FacadeWallGridElement;
            // Fallback thickness when the row is not parented by a FacadeWallGridElement, e.g.
            // while the grid is still being assembled.
            double thickness = 0.1;
            if (parent != null)
            {
                thickness = parent.FacadeProps.Thickness;
            }

            BaseGridArrayElementProperties props = this.Props;
            // Profiles are only built when a horizontal profile file is set, profile creation is
            // switched on and the profile object is loaded; otherwise the row has only the base
            // geometry.
            if (props != null && !String.IsNullOrEmpty(props.ProfileFileH) && props.CreateProfiles && this.ProfileH != null)
            {
                // One solid per field border, so a row with no borders gets no profile solids.
                foreach (Line3 line in this.fieldArray.FieldBorders)
                {
                    Solid profileSolid = new Solid();

                    // A fresh polygon is taken for each border, so the scaling and rotations below
                    // never add up across iterations.
                    Poly3 polyProfileH = this.ProfileH.GetPoly3(true);

                    // Stretches the profile height to the facade thickness plus 0.002. Example:
                    // with the default 0.1 and a flat height of 0.05 the factor is 0.102 / 0.05 =
                    // 2.04. A flat height of zero would divide by zero.
                    polyProfileH.Scale(1, (0.002 + thickness) / polyProfileH.FlatHeight, 1);
                    // The order of these steps matters: rotate about Z in place, move to the
                    // border start, turn upright about Y around the new center, then drop the
                    // center to z = 0.
                    polyProfileH.Rotate(polyProfileH.GetCenter(), Vector3.unitZ, Math.PI / 2);
                    polyProfileH.Translate(line.p1);
                    polyProfileH.Rotate(polyProfileH.GetCenter(), Vector3.unitY, Math.PI / 2);
                    polyProfileH.Translate(0, 0, -polyProfileH.GetCenter().z);

                    // The sweep runs along local X for the border length; the row transformation
                    // below then places it.
                    profileSolid.Sweep(polyProfileH, new Vector3(line.Length, 0, 0), 1, 1, 1);
                    this.solids.Add(profileSolid);

                    // The transform is applied after the solid is added to the list; it acts on
                    // the same object, so the stored solid ends up in grid coordinates.
                    profileSolid.Transform(this.fieldArray.Parent.Transformation.Matrix);
                }
            }
        }

        /// <inheritdoc />
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // The row draws nothing in the top view.
            if (viewMan is ViewManTopView)
            {
                return;
            }
            base.Insert2DRep(viewMan);
        }

        /// <inheritdoc />
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);
        }

        /// <inheritdoc />
        public override void UpdateFields()
        {
        }

        /// <inheritdoc />
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();
        }
    }
}
