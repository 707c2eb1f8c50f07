/*
 * Holds one circle read from a drawing entity: a Circle3 for the geometry and LineProperties for
 * its style. It supports clone, value copy and serialization. For output, the circle is
 * discretized into an unfilled V2DPolygon; the bounds are computed exactly from the center and
 * radius.
 */
using System;
using System.Runtime.Serialization;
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
    public class AcadImportCircle : AcadImportEntity, IDisposable
    {
        private readonly Circle3 circle;
        private LineProperties lineProps;
        private bool disposed;
        /// <summary>
        /// The center, radius and normal define the circle; the line properties start with their
        /// default values.
        /// </summary>
        public AcadImportCircle(IAcadEntity entity, Vector3 center, double radius, Vector3 normal) : base(entity)
        {
            circle = new Circle3(center, radius, normal);
            lineProps = new LineProperties();
        }

        public AcadImportCircle(AcadImportCircle source) : base(source)
        {
            circle = (Circle3)source.circle.Clone();
            lineProps = (LineProperties)source.lineProps.Clone();
        }

        protected AcadImportCircle(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            circle = (Circle3)info.GetValue("circle", typeof(Circle3));
            lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
        }

        public override object Clone()
        {
            return new AcadImportCircle(this);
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
            info.AddValue("circle", circle);
            info.AddValue("LineProps", lineProps);
        }

        /// <summary>
        /// Throws for null or for another entity type; the values go into the destination's
        /// existing circle and line properties, because circle is readonly.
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
            AcadImportCircle acadImportCircle = destEntity as AcadImportCircle;
            if (!(destEntity is AcadImportCircle))
            {
                throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportCircle'!");
            }
            base.CopyValuesTo(destEntity);
            acadImportCircle.circle.CopyValuesFrom(this.circle);
            acadImportCircle.lineProps.CopyValuesFrom(this.lineProps);
        }

        public override V2DObject CreateV2DObject()
        {
            // The points from DiscretizeOld form a Z-axis Poly2 with an empty hatch fill, so only
            // the outline is drawn.
            return new V2DPolygon(new Poly2(circle.DiscretizeOld(), AxisType.Z),
                HatchFillProperties.Empty, this.lineProps, V2DObjectBehaviorFlags.Default);
        }

        /// <summary>
        /// The box is widened to center ± radius in x and y, and the normal is not considered. For
        /// example, center (3,4) with radius 2 covers x 1..5 and y 2..6. The box is only ever
        /// extended, never shrunk.
        /// </summary>
        public override void AddBounds(BBox2 boundingBox)
        {
            Vector3 vector = new Vector3(circle.Center);
            vector.x -= circle.Radius;
            vector.y -= circle.Radius;
            Vector3 vector2 = new Vector3(circle.Center);
            vector2.x += circle.Radius;
            vector2.y += circle.Radius;
            if (vector.x < boundingBox.min.x)
                boundingBox.min.x = vector.x;
            if (vector.y < boundingBox.min.y)
                boundingBox.min.y = vector.y;
            if (vector2.x > boundingBox.max.x)
                boundingBox.max.x = vector2.x;
            if (vector2.y > boundingBox.max.y)
                boundingBox.max.y = vector2.y;
        }

        public override void Translate(Vector2 translation)
        {
            // Moves the circle by the 2D offset turned into a Vector3.
            circle.Translate(new Vector3(translation));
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
