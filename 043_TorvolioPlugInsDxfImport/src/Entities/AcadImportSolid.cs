/*
 * Wraps a solid-filled polygon taken from a CAD entity: the caller supplies the outline as a
 * Poly3, and the class adds default line properties and a solid black fill. It then provides the
 * usual import-entity operations: cloning, serialization, in-place copying, bounds, translation
 * and conversion to a V2DPolygon. The outline passed to the entity constructor is stored by
 * reference, so later changes the caller makes to that Poly3 show up here. The copy constructor
 * and Clone make separate copies. Dispose releases the two property objects but not the outline.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Serialization;
using TeighaX;

namespace Torvolio.PlugIns.DxfImport.Entities
{
    [Serializable]
    [ClassVersion(10)]
    public class AcadImportSolid : AcadImportEntity, IDisposable
    {
        #region Constructors

        public AcadImportSolid(IAcadEntity entity, Poly3 poly)
            : base(entity)
        {
            // The Poly3 is stored as given, not cloned, and must not be null: bounds, translation
            // and drawing all dereference it.
            this.polyField = poly;
            this.linePropsField = new LineProperties();
            this.fillPropsField = new HatchFillProperties(FillStyle.Solid, Color.Black);
        }

        public AcadImportSolid(AcadImportSolid source)
            : base(source)
        {
            // Deep copy: the outline and both property objects are cloned, so the copy never
            // shares state with the source.
            this.polyField = source.polyField.Clone() as Poly3;
            this.linePropsField = source.linePropsField.Clone() as LineProperties;
            this.fillPropsField = source.fillPropsField.Clone() as HatchFillProperties;
        }

        protected AcadImportSolid(SerializationInfo e, StreamingContext x)
            : base(e, x)
        {
            this.polyField = e.GetValue("poly", typeof(Poly3)) as Poly3;
            this.linePropsField = e.GetValue("LineProps", typeof(LineProperties)) as LineProperties;
            // The branch depends on the class version reported by the serialization utility. Below
            // 10, the stored FillProps is a plain FillProperties, which is wrapped in a
            // HatchFillProperties.
            if (Torvolio.PrilaZo.Serialization.Util.GetCurrentClassVersion(this.GetType().FullName) < 10)
            {
                this.fillPropsField = new HatchFillProperties(e.GetValue("FillProps", typeof(FillProperties)) as FillProperties);
            }
            else
            {
                this.fillPropsField = e.GetValue("FillProps", typeof(HatchFillProperties)) as HatchFillProperties;
            }
        }

        #endregion // Constructors

        #region Override of AcadImportEntity (10)
        public override object Clone()
        {
            return new AcadImportSolid(this);
        }

        /// <summary>
        /// Only the two property objects are released. After this call, CopyValuesTo and
        /// CreateV2DObject would receive null properties.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                if (disposing)
                {
                    if (this.linePropsField != null)
                    {
                        this.linePropsField.Dispose();
                        this.linePropsField = null;
                    }
                    if (this.fillPropsField != null)
                    {
                        this.fillPropsField.Dispose();
                        this.fillPropsField = null;
                    }
                }
            }
            this.disposed = true;
        }

        public void Dispose()
        {
            this.Dispose(true);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("poly", this.polyField);
            info.AddValue("LineProps", this.linePropsField);
            info.AddValue("FillProps", this.fillPropsField);
        }

        /// <summary>
        /// Values go into the destination's existing objects through CopyValuesFrom, which keeps
        /// the readonly polyField valid. Copying onto itself returns at once, and a null or
        /// non-solid destination throws.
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
            AcadImportSolid acadImportSolid = destEntity as AcadImportSolid;
            if (acadImportSolid == null)
            {
                throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportSolid'!");
            }
            base.CopyValuesTo(destEntity);
            acadImportSolid.polyField.CopyValuesFrom(this.polyField);
            acadImportSolid.linePropsField.CopyValuesFrom(this.linePropsField);
            acadImportSolid.fillPropsField.CopyValuesFrom(this.fillPropsField);
        }

        /// <summary>
        /// Unlike the hatch, this method always returns a polygon, even when the outline has no
        /// points.
        /// </summary>
        public override V2DObject CreateV2DObject()
        {
            return new V2DPolygon(new Poly2(this.polyField, AxisType.XYZ), this.fillPropsField, this.linePropsField, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Printable | V2DObjectBehaviorFlags.Exportable);
        }

        public override void AddBounds(BBox2 boundingBox)
        {
            BBox3 bBox = this.polyField.GetBBox();
            boundingBox.AddBounds(bBox);
        }

        public override void Translate(Vector2 translation)
        {
            // The outline moves in x and y only; z is offset by 0.0.
            this.polyField.Translate(translation.x, translation.y, 0.0);
        }

        #endregion

        #region Public methods
        public LineProperties LineProps => this.linePropsField;
        public FillProperties FillProps => this.fillPropsField;
        #endregion

        #region Member Variables

        private readonly Poly3 polyField;
        private LineProperties linePropsField;
        private HatchFillProperties fillPropsField;
        private bool disposed;
        private const int CurrentVersion = 10;
        #endregion // Member Variables
    }
}
