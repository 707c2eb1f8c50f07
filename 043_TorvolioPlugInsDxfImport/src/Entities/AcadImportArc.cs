/*
 * Holds one arc read from a drawing entity: an Arc3 for the geometry and LineProperties for its
 * style. It supports clone, value copy and serialization. For output, the arc is discretized into
 * points that become an unfilled V2DPolygon, and the bounds come from the same points.
 */
using System;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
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
    public class AcadImportArc : AcadImportEntity, IDisposable
    {
        private readonly Arc3 arc;
        private LineProperties lineProps;
        private bool disposed;
        /// <summary>
        /// The radius is passed for both radii of the Arc3, so the result is circular; the start
        /// point, end point and normal define the sweep.
        /// </summary>
        public AcadImportArc(IAcadEntity entity, Vector3 center, double radius, Vector3 normal, Vector3 startPoint, Vector3 endPoint) : base(entity)
        {
            arc = new Arc3(center, radius, radius, startPoint, endPoint, normal);
            lineProps = new LineProperties();
        }

        public AcadImportArc(AcadImportArc source) : base(source)
        {
            arc = (Arc3)source.arc.Clone();
            lineProps = (LineProperties)source.lineProps.Clone();
        }

        protected AcadImportArc(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            arc = (Arc3)info.GetValue("arc", typeof(Arc3));
            lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
        }

        public override object Clone()
        {
            return new AcadImportArc(this);
        }

        /// <summary>
        /// The disposed flag makes repeated calls no-ops; after disposal lineProps is null.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (this.disposed)
            {
                return;
            }
            if (disposing && lineProps != null)
            {
                lineProps.Dispose();
                lineProps = null;
            }
            this.disposed = true;
        }

        public void Dispose()
        {
            Dispose(true);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("arc", arc);
            info.AddValue("LineProps", this.lineProps);
        }

        /// <summary>
        /// Throws for null or for another entity type; the values go into the destination's
        /// existing arc and line properties, because arc is readonly.
        /// </summary>
        public override void CopyValuesTo(AcadImportEntity destEntity)
        {
            if (destEntity == null)
            {
                throw new BaseArgumentNullException("destEntity");
            }
            if (destEntity == this)
            {
                return;
            }
            AcadImportArc acadImportArc = destEntity as AcadImportArc;
            if (!(destEntity is AcadImportArc))
            {
                throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportArc'!");
            }
            base.CopyValuesTo(destEntity);
            acadImportArc.arc.CopyValuesFrom(this.arc);
            acadImportArc.lineProps.CopyValuesFrom(this.lineProps);
        }

        public override V2DObject CreateV2DObject()
        {
            // The discretized points form a Z-axis Poly2 with an empty hatch fill, so only the
            // outline is drawn with lineProps.
            return new V2DPolygon(new Poly2(arc.Discretize(false), AxisType.Z), 
                    HatchFillProperties.Empty, this.lineProps, V2DObjectBehaviorFlags.Default);
        }

        public override void AddBounds(BBox2 boundingBox)
        {
            // The bounds come from the same discretized points as the polygon, not from the exact
            // curve.
            BBox3 bbox = arc.Discretize(false).GetBBox();
            boundingBox.AddBounds(bbox);
        }

        public override void Translate(Vector2 translation)
        {
            arc.Translate(new Vector3(translation));
        }

        public LineProperties LineProps
        {
            get
            {
                return this.lineProps;
            }
        }
    }
}
