/*
 * Records a block reference from a drawing: the insertion point, block name, visibility, per-axis
 * scale factors and rotation. It creates no V2D object itself; GetTransformation gives the matrix
 * that places the block content. Serialized data is versioned: scaling exists from version 10 and
 * rotation from version 11, and older data gets unit scaling and zero rotation.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using TeighaX;
namespace Torvolio.PlugIns.DxfImport.Entities
{
    [Serializable]
    public class AcadImportBlockReference : AcadImportEntity
    {
        private readonly Vector3 insertionPoint;
        private string name;
        private bool visible;
        private readonly Vector3 scaling;
        private double rotation;
        /// <summary>
        /// Raising this version means the deserialization constructor must check the new fields
        /// against it.
        /// </summary>
        private const int CurrentVersion = 11;
        /// <summary>
        /// Throws BaseArgumentException unless entity is an IAcadBlockReference. The insertion
        /// point comes from the point argument, while name, visibility, scales and rotation are
        /// read from the entity.
        /// </summary>
        public AcadImportBlockReference(IAcadEntity entity, Vector3 point) : base(entity)
        {
            Version = CurrentVersion;
            IAcadBlockReference acadBlockReference = entity as IAcadBlockReference;
            if (acadBlockReference == null)
            {
                throw new BaseArgumentException("Entity is not an 'IAcadBlockReference'.", "entity");
            }
            insertionPoint = point;
            name = acadBlockReference.Name;
            visible = acadBlockReference.Visible;
            scaling = new Vector3(acadBlockReference.XScaleFactor, acadBlockReference.YScaleFactor, acadBlockReference.ZScaleFactor);
            rotation = acadBlockReference.Rotation;
        }

        /// <summary>
        /// The vectors are cloned, so a copy never shares them with its source.
        /// </summary>
        public AcadImportBlockReference(AcadImportBlockReference source) : base(source)
        {
            insertionPoint = (Vector3)source.insertionPoint.Clone();
            name = source.name;
            visible = source.visible;
            scaling = (Vector3)source.scaling.Clone();
            rotation = source.rotation;
        }

        /// <summary>
        /// Missing data falls back to defaults. Below version 10, scaling becomes (1,1,1); below
        /// version 11, rotation becomes 0. A version 10 stream therefore keeps its scaling but gets
        /// rotation 0. A SerializationException is logged and also leaves the default.
        /// </summary>
        protected AcadImportBlockReference(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            insertionPoint = (Vector3)info.GetValue("point", typeof(Vector3));
            name = info.GetString("name");
            visible = info.GetBoolean("visible");
            scaling = null;
            try
            {
                if (Version >= 10)
                    scaling = (Vector3)info.GetValue("scaling", typeof(Vector3));
            }
            catch (SerializationException ex)
            {
                Logging.Log(this, "Deserialization constructor", ex, LoggingType.Error);
            }
            if (scaling == null)
                scaling = new Vector3(1.0, 1.0, 1.0);
            rotation = 0.0;
            try
            {
                if (Version >= 11)
                    rotation = info.GetDouble("rotation");
            }
            catch (SerializationException ex)
            {
                Logging.Log(this, "Deserialization constructor", ex, LoggingType.Error);
            }
        }

        public override object Clone()
        {
            return new AcadImportBlockReference(this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Writes with the current version, so a later read looks for both scaling and
            // rotation.
            this.Version = CurrentVersion;
            base.GetObjectData(info, context);
            info.AddValue("point", this.insertionPoint);
            info.AddValue("name", this.name);
            info.AddValue("visible", this.visible);
            info.AddValue("scaling", this.scaling);
            info.AddValue("rotation", this.rotation);
        }

        /// <summary>
        /// Throws for null or for another entity type; the vectors are copied into the
        /// destination's existing readonly instances.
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
            AcadImportBlockReference acadImportBlockReference = destEntity as AcadImportBlockReference;
            if (!(destEntity is AcadImportBlockReference))
            {
                throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportBlockReference'!");
            }
            base.CopyValuesTo(destEntity);
            acadImportBlockReference.insertionPoint.CopyValuesFrom(this.insertionPoint);
            acadImportBlockReference.name = this.name;
            acadImportBlockReference.visible = this.visible;
            acadImportBlockReference.scaling.CopyValuesFrom(this.scaling);
            acadImportBlockReference.rotation = this.rotation;
        }

        public override V2DObject CreateV2DObject()
        {
            return null;
        }

        /// <summary>
        /// Only the insertion point extends the box, so the extent of the block content is not
        /// included.
        /// </summary>
        public override void AddBounds(BBox2 boundingBox)
        {
            if (this.insertionPoint.x < boundingBox.min.x)
                boundingBox.min.x = this.insertionPoint.x;
            if (this.insertionPoint.y < boundingBox.min.y)
                boundingBox.min.y = this.insertionPoint.y;
            if (this.insertionPoint.x > boundingBox.max.x)
                boundingBox.max.x = this.insertionPoint.x;
            if (this.insertionPoint.y > boundingBox.max.y)
                boundingBox.max.y = this.insertionPoint.y;
        }

        public override void Translate(Vector2 translation)
        {
            // Moves the insertion point in x and y only; z is unchanged.
            insertionPoint.Translate(translation.x, translation.y, 0.0);
        }

        /// <summary>
        /// Scaling is combined with a Z rotation by the negated rotation angle, and the insertion
        /// point is then added as a post-translation. For example, with rotation 0, scaling (2,2,1)
        /// and insertion point (10,5,0), the block point (1,1,0) maps to (12,7,0).
        /// </summary>
        public Matrix4 GetTransformation()
        {
            Matrix4 matrix4 = Matrix4.Scaling(this.scaling.x, this.scaling.y, this.scaling.z) * Matrix4.RotationZ(-this.rotation);
            matrix4.PostTranslate(this.insertionPoint);
            return matrix4;
        }

        /// <summary>
        /// Returns the live vector, which Translate changes in place.
        /// </summary>
        public Vector3 InsertionPoint
        {
            get
            {
                return insertionPoint;
            }
        }

        public string Name
        {
            get
            {
                return name;
            }
        }

        public bool Visible
        {
            get
            {
                return visible;
            }
        }

        public Vector3 Scaling
        {
            get
            {
                return scaling;
            }
        }

        public double Rotation
        {
            get
            {
                return rotation;
            }
        }
    }
}
