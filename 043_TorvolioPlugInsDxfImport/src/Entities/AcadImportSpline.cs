/*
 * Holds a spline built from a set of control points, together with its line properties, for use as
 * an import entity. The geometry stays a Spline3. CreateV2DObject and AddBounds both call
 * Discretize each time they run, so drawing and bounds always come from a fresh point list and
 * nothing is cached. The spline has no fill. Serialization writes only the spline and the line
 * properties, after the base data.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using TeighaX;

namespace Torvolio.PlugIns.DxfImport.Entities
{
    [Serializable]
    public class AcadImportSpline : AcadImportEntity, IDisposable
    {
        #region Constructors
        public AcadImportSpline(IAcadEntity entity, Poly3 controlPoints)
            : base(entity)
        {
            // The Spline3 is built once from the control points. Later edits go through the spline
            // itself, for example in Translate and CopyValuesTo.
            this.splineField = new Spline3(controlPoints);
            this.linePropsField = new LineProperties();
        }

        public AcadImportSpline(AcadImportSpline source)
            : base(source)
        {
            // The spline and the line properties are cloned, so the copy and the source share no
            // geometry.
            this.splineField = source.splineField.Clone() as Spline3;
            this.linePropsField = source.linePropsField.Clone() as LineProperties;
        }

        protected AcadImportSpline(SerializationInfo e, StreamingContext x)
            : base(e, x)
        {
            this.splineField = e.GetValue("spline", typeof(Spline3)) as Spline3;
            this.linePropsField = e.GetValue("LineProps", typeof(LineProperties)) as LineProperties;
        }

        #endregion // Constructors

        #region Override of AcadImportEntity (10)
        public override object Clone()
        {
            return new AcadImportSpline(this);
        }

        /// <summary>
        /// Releases the line properties only when called with disposing set; the spline is not
        /// disposed. The flag is set either way, so later calls do nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed && disposing && this.linePropsField != null)
            {
                this.linePropsField.Dispose();
                this.linePropsField = null;
            }
            disposed = true;
        }

        public void Dispose()
        {
            Dispose(true);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("spline", splineField);
            info.AddValue("LineProps", linePropsField);
        }

        /// <summary>
        /// The spline is readonly, so its values are copied into the destination's existing Spline3
        /// instead of replacing it. A self-copy returns early, and a null or non-spline destination
        /// throws.
        /// </summary>
        public override void CopyValuesTo(AcadImportEntity destEntity)
        {
            if (destEntity == null)
            {
                throw new BaseArgumentNullException("destEntity");
            }
            if (object.ReferenceEquals(destEntity, this))
            {
                return;
            }
            AcadImportSpline acadImportSpline = destEntity as AcadImportSpline;
            if (acadImportSpline == null)
            {
                throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportSpline'!");
            }
            base.CopyValuesTo(destEntity);
            acadImportSpline.splineField.CopyValuesFrom(splineField);
            acadImportSpline.linePropsField.CopyValuesFrom(linePropsField);
        }

        public override V2DObject CreateV2DObject()
        {
            // The spline is discretized into points and drawn as a polygon with
            // HatchFillProperties.Empty, so only its outline appears.
            return new V2DPolygon(new Poly2(splineField.Discretize(), AxisType.XYZ), HatchFillProperties.Empty, linePropsField, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Printable | V2DObjectBehaviorFlags.Exportable);
        }

        public override void AddBounds(BBox2 boundingBox)
        {
            // The bounds come from a fresh discretization, so they follow the sampled points
            // rather than the control points.
            BBox3 bBox = splineField.Discretize().GetBBox();
            boundingBox.AddBounds(bBox);
        }

        public override void Translate(Vector2 translation)
        {
            splineField.Translate(new Vector3(translation));
        }
        #endregion

        #region Public methods
        public LineProperties LineProps => linePropsField;
        #endregion

        #region Member Variables
        private readonly Spline3 splineField;
        private LineProperties linePropsField;
        private bool disposed;
        #endregion // Member Variables
    }
}
