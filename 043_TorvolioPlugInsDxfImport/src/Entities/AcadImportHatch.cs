/*
 * Builds a closed, fillable outline from a CAD hatch entity read through the TeighaX COM
 * interface, and keeps it as a Poly3 with line and fill properties that can be cloned, serialized,
 * moved and turned into a V2DPolygon. The entity constructor first sets the fill style from the
 * hatch pattern, then reads the boundary vertices from the entity's group-code and value buffers.
 * Any exception in that import is logged, leaving whatever the constructor had already set, so a
 * hatch that failed before any vertex was read keeps an empty outline. CreateV2DObject returns
 * null while the outline has no points, so such a hatch draws nothing.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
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
    public class AcadImportHatch : AcadImportEntity, IDisposable
    {
        #region Constructors
        public AcadImportHatch(IAcadEntity entity, double scaling)
            : base(entity)
        {
            // These defaults are assigned before Init so that they remain in place if Init throws.
            // The Invalid styles stay unless Init recognises the pattern.
            this.poly = new Poly3();
            this.linePropsField = new LineProperties(LineStyle.Invalid);
            this.fillPropsField = new HatchFillProperties(FillStyle.Invalid, Color.Black);

            try
            {
                // Init may replace poly and change the fill fields. Exceptions are logged rather
                // than rethrown, so construction always completes.
                this.Init(entity, scaling);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        public AcadImportHatch(AcadImportHatch source)
            : base(source)
        {
            // Each part is cloned, so the copy and the source never share the outline or the
            // property objects.
            this.poly = source.poly.Clone() as Poly3;
            this.linePropsField = source.linePropsField.Clone() as LineProperties;
            this.fillPropsField = source.fillPropsField.Clone() as HatchFillProperties;
        }

        protected AcadImportHatch(SerializationInfo e, StreamingContext x)
            : base(e, x)
        {
            this.poly = e.GetValue("poly", typeof(Poly3)) as Poly3;
            this.linePropsField = e.GetValue("LineProps", typeof(LineProperties)) as LineProperties;
            // The branch depends on the class version reported by the serialization utility. Below
            // 10, FillProps is read as a plain FillProperties and wrapped in a
            // HatchFillProperties; otherwise it is read as the hatch type directly.
            if (Torvolio.PrilaZo.Serialization.Util.GetCurrentClassVersion(this.GetType().FullName) < 10)
            {
                this.fillPropsField = new HatchFillProperties(e.GetValue("FillProps", typeof(FillProperties)) as FillProperties);
            }
            else
            {
                this.fillPropsField = e.GetValue("FillProps", typeof(HatchFillProperties)) as HatchFillProperties;
            }
        }
        #endregion

        #region Override of AcadImportEntity

        public override object Clone()
        {
            return new AcadImportHatch(this);
        }

        /// <summary>
        /// Releases the line and fill properties only; the Poly3 is not disposed. A second call
        /// does nothing because disposed is already true.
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
            info.AddValue("poly", this.poly);
            info.AddValue("LineProps", this.linePropsField);
            info.AddValue("FillProps", this.fillPropsField);
        }

        /// <summary>
        /// Updates the destination's existing poly and property objects in place through
        /// CopyValuesFrom instead of swapping references, so the destination must not have been
        /// disposed. Passing the same instance returns at once, and a null or non-hatch destination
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
            AcadImportHatch acadImportHatch = destEntity as AcadImportHatch;
            if (acadImportHatch == null)
            {
                throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportSolid'!");
            }
            base.CopyValuesTo(destEntity);
            acadImportHatch.poly.CopyValuesFrom(this.poly);
            acadImportHatch.linePropsField.CopyValuesFrom(this.linePropsField);
            acadImportHatch.fillPropsField.CopyValuesFrom(this.fillPropsField);
        }

        public override V2DObject CreateV2DObject()
        {
            // An empty outline, for example after a failed Init or a hatch without exactly one
            // loop, yields no drawable object.
            if (this.poly.Points.Count > 0)
            {
                return new V2DPolygon(new Poly2(this.poly, AxisType.XYZ), this.fillPropsField, this.linePropsField, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Printable | V2DObjectBehaviorFlags.Exportable);
            }
            return null;
        }

        public override void AddBounds(BBox2 boundingBox)
        {
            BBox3 bBox = this.poly.GetBBox();
            boundingBox.AddBounds(bBox);
        }

        public override void Translate(Vector2 translation)
        {
            // Only x and y move; the z offset is always 0.0.
            this.poly.Translate(translation.x, translation.y, 0.0);
        }
        #endregion

        #region Public methods
        public LineProperties LineProps => this.linePropsField;

        /// <summary>
        /// Exposes the HatchFillProperties field through its FillProperties base type.
        /// </summary>
        public FillProperties FillProps => this.fillPropsField;

        public Poly3 Poly => this.poly;
        #endregion

        #region Private Methods (1) 

        private void Init(IAcadEntity entity, double scaling)
        {
            object codesBuffer = default(object);
            object valuesBuffer = default(object);
            // Rejects any entity that is not an IAcadHatch. The exception is caught and logged by
            // the constructor.
            if (!(entity is IAcadHatch acadHatch))
            {
                throw new BaseArgumentException("Entity is not an 'IAcadHatch'.", "entity");
            }
            // Pattern handling runs only for plain hatch objects with the normal hatch style. Any
            // other hatch keeps the Invalid fill set in the constructor.
            if (acadHatch.HatchObjectType == AcHatchObjectType.acHatchObject && acadHatch.HatchStyle == AcHatchStyle.acHatchStyleNormal)
            {
                switch (acadHatch.PatternName)
                {
                    case "LINE":
                        // Only an angle within 1E-05 of pi/4 is drawn as a backward diagonal.
                        if (Math.Abs(acadHatch.PatternAngle - Math.PI / 4.0) < 1E-05)
                        {
                            this.fillPropsField.HatchStyle = System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal;
                            this.fillPropsField.FillStyle = FillStyle.Pattern;
                        }
                        break;
                    case "SOLID":
                        this.fillPropsField.FillStyle = FillStyle.Solid;
                        break;
                    default:
                        if (acadHatch.PatternAngle - Math.PI / 4.0 < 1E-05)
                        {
                            this.fillPropsField.HatchStyle = System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal;
                            this.fillPropsField.FillStyle = FillStyle.Pattern;
                        }
                        break;
                }
            }
            // Only single-loop hatches are read for vertices. With any other loop count, poly
            // stays empty and CreateV2DObject returns null.
            if (acadHatch.NumberOfLoops == 1)
            {
                ((OdaBagFiler)ProgIdActivator.CreateInstance("TeighaX.OdaBagFiler")).ObjectToBuffer(acadHatch, ref codesBuffer, ref valuesBuffer);
                short[] codes = (short[])codesBuffer;
                object[] values = (object[])valuesBuffer;
                for (int i = 0; i < codes.Length; i++)
                {
                    if (codes[i] != 92)
                    {
                        continue;
                    }
                    // A value that is not an int counts as -1, so it passes this test. Only int
                    // values of 2 or more skip the entry.
                    if (((values[i] is int) ? ((int)values[i]) : (-1)) >= 2)
                    {
                        continue;
                    }
                    // The entry right after code 92 gives the vertex count. Fewer than three
                    // vertices cannot enclose an area, so such entries are skipped.
                    int vertexCount = (values[i + 1] is int) ? ((int)values[i + 1]) : (-1);
                    if (vertexCount <= 2)
                    {
                        continue;
                    }
                    // Each qualifying code-92 entry starts a new closed outline. If several
                    // qualify, the last one read is kept.
                    this.poly = new Poly3();
                    this.poly.Closed = true;
                    for (int j = 0; j < vertexCount; j++)
                    {
                        // Vertices are read with a stride of three starting at i + 3. For example,
                        // with i = 5 and vertexCount = 4, the indices checked are 8, 11, 14 and
                        // 17. Only entries with code 10 are used.
                        if (codes[i + 3 + j * 3] != 10)
                        {
                            continue;
                        }
                        // Only values given as three doubles are taken as points. Other shapes are
                        // skipped, so the outline may end up with fewer points than vertexCount.
                        if (values[i + 3 + j * 3] is double[] point && point.Length == 3)
                        {
                            Vector3 p = new Vector3(point[0], point[1], point[2]);
                            // The same factor is applied on all three axes, so a scaling of 2
                            // turns (1, 3, 0) into (2, 6, 0).
                            p.Scale(scaling, scaling, scaling);
                            this.poly.Points.Add(p);
                        }
                    }
                }
            }
        }

        #endregion

        #region Member Variables
        private Poly3 poly;
        private LineProperties linePropsField;
        private HatchFillProperties fillPropsField;
        private bool disposed;
        private const int CurrentVersion = 10;
        #endregion // Member Variables
    }
}
