/*
 * Imports a text entity and prepares it for drawing as a V2DText anchored at its top-left corner.
 * The constructor maps the CAD alignment onto HAlign and VAlign in TextData and picks either the
 * insertion point or the alignment point. UpdateWorldDimensions then measures the text with the
 * current font. UpdatePosition uses those extents to move the point from the chosen anchor to the
 * top-left corner, which both AddBounds and CreateV2DObject assume. The instance owns its Font:
 * the Font is created from TextData, rebuilt by UpdateFont, and released by Dispose.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.Serialization;
using Torvolio.CyCore;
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
    public class AcadImportText : AcadImportEntity, IDisposable
    {
        #region Constructors
        public AcadImportText(IAcadEntity entity, Vector3 insertPoint, Vector3 alignPoint)
            : base(entity)
        {
            // The instance is marked with the current version from the start, so data it writes
            // later carries the Angle value.
            Version = CurrentVersion;

            if (!(entity is IAcadText acadText))
            {
                throw new BaseArgumentException("Entity is not an 'IAcadText'.", "entity");
            }

            this.textField = acadText.TextString;
            // TextData must exist before GetPoint runs, because GetPoint writes the alignment into
            // it. The font is created only afterwards, from the finished data.
            this.dataField = new TextData();
            this.pointField = this.GetPoint(acadText, insertPoint, alignPoint);
            this.fontField = this.dataField.CreateFont();
            // Rotation arrives in degrees and is stored in radians; 90 becomes about 1.5708.
            worldAngleField = DegreesToRadians(acadText.Rotation);
            // Both extents start at 0.1 and keep that value until UpdateWorldDimensions measures
            // the real text box.
            worldHeightField = 0.1;
            worldWidthField = 0.1;
        }

        public AcadImportText(AcadImportText source)
            : base(source)
        {
            if (source.pointField != null)
            {
                this.pointField = source.pointField.Clone() as Vector3;
            }
            else
            {
                this.pointField = null;
            }
            if (source.textField != null)
            {
                this.textField = source.textField.Clone() as string;
            }
            else
            {
                this.textField = null;
            }
            // The Font is not shared with the source. A new one is created from the cloned
            // TextData, so disposing either instance leaves the other's font intact.
            if (source.dataField != null)
            {
                this.dataField = source.dataField.Clone() as TextData;
                this.fontField = this.dataField.CreateFont();
            }
            else
            {
                this.dataField = null;
                this.fontField = null;
            }
            this.worldHeightField = source.worldHeightField;
            this.worldWidthField = source.worldWidthField;
            this.worldAngleField = source.worldAngleField;
        }

        protected AcadImportText(SerializationInfo e, StreamingContext x)
            : base(e, x)
        {
            this.pointField = e.GetValue("point", typeof(Vector3)) as Vector3;
            this.textField = e.GetString("text");
            this.dataField = e.GetValue("textData", typeof(TextData)) as TextData;
            this.worldHeightField = e.GetDouble("worldHeight");
            this.worldWidthField = e.GetDouble("worldWidth");
            // The angle defaults to 0.0 and is read only when Version is at least 10. If the Angle
            // entry is missing, the resulting SerializationException is logged as a warning and
            // the angle stays 0.0.
            this.worldAngleField = 0.0;
            try
            {
                if (this.Version >= 10)
                {
                    this.worldAngleField = e.GetDouble("Angle");
                }
            }
            catch (SerializationException ex)
            {
                Logging.Log(this, "Deserialization constructor", ex.Message, LoggingType.Warning);
            }
            // The font is not serialized; it is always rebuilt from the restored TextData, so
            // textData must be present in the stream.
            this.fontField = this.dataField.CreateFont();
        }
        #endregion

        #region Override of AcadImportEntity
        public override object Clone()
        {
            return new AcadImportText(this);
        }

        /// <summary>
        /// Only the Font is released, because it is the only field this class creates and owns as a
        /// disposable.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed && disposing)
            {
                if (this.fontField != null)
                {
                    this.fontField.Dispose();
                    this.fontField = null;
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
            // Version is raised to CurrentVersion before the base data is written, matching the
            // Version >= 10 check that reads Angle back.
            Version = CurrentVersion;
            base.GetObjectData(info, context);
            info.AddValue("point", this.pointField);
            info.AddValue("text", this.textField);
            info.AddValue("textData", this.dataField);
            info.AddValue("worldHeight", this.worldHeightField);
            info.AddValue("worldWidth", this.worldWidthField);
            info.AddValue("Angle", this.worldAngleField);
        }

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
            AcadImportText acadImportText = destEntity as AcadImportText;
            if (acadImportText == null)
            {
                throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportText'!");
            }
            // pointField and dataField are readonly, so their values are copied into the
            // destination's existing objects. UpdateFont then rebuilds the destination's font so
            // it matches the copied TextData.
            base.CopyValuesTo(destEntity);
            acadImportText.pointField.CopyValuesFrom(this.pointField);
            acadImportText.textField = this.textField;
            acadImportText.dataField.CopyValuesFrom(this.dataField);
            acadImportText.UpdateFont();
            acadImportText.worldHeightField = this.worldHeightField;
            acadImportText.worldWidthField = this.worldWidthField;
            acadImportText.worldAngleField = this.worldAngleField;
        }

        public override V2DObject CreateV2DObject()
        {
            // UpdatePosition has turned the point into the box's top-left corner
            return new V2DText(new Vector2(this.pointField), this.textField, this.fontField, this.worldHeightField, this.worldWidthField, this.dataField.Scaled, this.worldAngleField, this.dataField.Color, 1, HAlignment.Left, VAlignment.Top, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Printable | V2DObjectBehaviorFlags.Exportable, 10);
        }

        /// <summary>
        /// With the point at the top-left corner and y pointing up, the text covers x to x + width
        /// and y − height to y. For example, a point (10, 20) with height 2 and width 8 can extend
        /// the box to min (10, 18) and max (18, 20). The box only grows; it never shrinks.
        /// </summary>
        public override void AddBounds(BBox2 boundingBox)
        {
            Vector3 p = new Vector3(this.pointField);
            p.y -= this.worldHeightField;
            Vector3 p2 = new Vector3(this.pointField);
            p2.x += this.worldWidthField;
            if (p.x < boundingBox.min.x)
            {
                boundingBox.min.x = p.x;
            }
            if (p.y < boundingBox.min.y)
            {
                boundingBox.min.y = p.y;
            }
            if (p2.x > boundingBox.max.x)
            {
                boundingBox.max.x = p2.x;
            }
            if (p2.y > boundingBox.max.y)
            {
                boundingBox.max.y = p2.y;
            }
        }

        public override void Translate(Vector2 translation)
        {
            this.pointField.Translate(translation.x, translation.y, 0.0);
        }
        #endregion

        #region Public methods
        public TextData TextData => this.dataField;

        /// <summary>
        /// The old font is disposed before it is replaced, so only one Font is held at a time. Call
        /// this after any change to TextData that affects the font.
        /// </summary>
        public void UpdateFont()
        {
            if (this.fontField != null)
            {
                this.fontField.Dispose();
                this.fontField = null;
            }
            this.fontField = this.dataField.CreateFont();
        }

        public void UpdateWorldDimensions(IView view)
        {
            // Measuring needs a Graphics object. The view is used when it is a Form, otherwise the
            // main MDI form is used. If neither is available, the extents stay unchanged.
            Form form = view as Form;
            if (form == null)
            {
                form = Torvolio.CyCore.Application.MDIForm;
            }
            if (form != null)
            {
                Graphics graphics = form.CreateGraphics();
                double aspect = 1.0;
                // The output text, resolved against the view's document, is measured instead of
                // the raw string. GetTextBoxDIN writes the height, width and aspect back through
                // the ref arguments.
                string drawnText = V2DText.GetOutputText(this.textField, view?.Document, view);
                V2DText.GetTextBoxDIN(graphics, this.fontField, drawnText, ref this.worldHeightField, ref this.worldWidthField, ref aspect, addDescent: false);
                graphics.Dispose();
                // For scaled text, the measured height-to-width ratio is kept, but the height is
                // set to aspect × WorldHeight. For example, a measured height of 2 and width of 8
                // give a ratio of 0.25; with an aspect of 1.2 and a WorldHeight of 5, the height
                // becomes 6 and the width 24. A zero width makes the ratio 1, so the width then
                // equals the height.
                if (this.dataField.Scaled)
                {
                    double ratio = (this.worldWidthField != 0.0) ? (this.worldHeightField / this.worldWidthField) : 1.0;
                    this.worldHeightField = aspect * this.dataField.WorldHeight;
                    this.worldWidthField = this.worldHeightField / ratio;
                }
            }
        }

        /// <summary>
        /// Moves the anchor point to the top-left corner, using the current extents, so it should
        /// run after UpdateWorldDimensions. Each call shifts the point again. For example,
        /// Right/Bottom alignment with a point (10, 0), width 8 and height 2 gives (2, 2).
        /// </summary>
        public void UpdatePosition()
        {
            // Left/Top text is already anchored at the top-left corner, so it needs no shift.
            if (this.dataField == null || (this.dataField.HAlign == HAlignment.Left && this.dataField.VAlign == VAlignment.Top))
            {
                return;
            }
            if (this.dataField.HAlign == HAlignment.Center)
            {
                this.pointField.x -= 0.5 * this.worldWidthField;
            }
            else if (this.dataField.HAlign == HAlignment.Right)
            {
                this.pointField.x -= this.worldWidthField;
            }
            // y points up, so moving from a middle or bottom anchor to the top edge adds height.
            if (this.dataField.VAlign == VAlignment.Middle)
            {
                this.pointField.y += 0.5 * this.worldHeightField;
            }
            else if (this.dataField.VAlign == VAlignment.Bottom)
            {
                this.pointField.y += this.worldHeightField;
            }
        }
        #endregion

        #region Private Methods (1) 

        /// <summary>
        /// Returns alignPoint for every alignment except acAlignmentLeft, which uses insertPoint.
        /// HAlign and VAlign are written into dataField as a side effect, and alignments not listed
        /// keep TextData's existing values.
        /// </summary>
        private Vector3 GetPoint(IAcadText text, Vector3 insertPoint, Vector3 alignPoint)
        {
            if (text == null)
            {
                return null;
            }
            Vector3 result = alignPoint;
            switch (text.Alignment)
            {
                case AcAlignment.acAlignmentAligned:
                    this.dataField.HAlign = HAlignment.Center;
                    this.dataField.VAlign = VAlignment.Middle;
                    break;
                case AcAlignment.acAlignmentBottomCenter:
                    this.dataField.HAlign = HAlignment.Center;
                    this.dataField.VAlign = VAlignment.Bottom;
                    break;
                case AcAlignment.acAlignmentBottomLeft:
                    this.dataField.HAlign = HAlignment.Left;
                    this.dataField.VAlign = VAlignment.Bottom;
                    break;
                case AcAlignment.acAlignmentBottomRight:
                    this.dataField.HAlign = HAlignment.Right;
                    this.dataField.VAlign = VAlignment.Bottom;
                    break;
                // Both Center and Middle map to a bottom vertical anchor, the same as
                // BottomCenter.
                case AcAlignment.acAlignmentCenter:
                    this.dataField.HAlign = HAlignment.Center;
                    this.dataField.VAlign = VAlignment.Bottom;
                    break;
                case AcAlignment.acAlignmentFit:
                    this.dataField.HAlign = HAlignment.Center;
                    this.dataField.VAlign = VAlignment.Middle;
                    break;
                case AcAlignment.acAlignmentLeft:
                    result = insertPoint;
                    this.dataField.HAlign = HAlignment.Left;
                    this.dataField.VAlign = VAlignment.Bottom;
                    break;
                case AcAlignment.acAlignmentMiddle:
                    this.dataField.HAlign = HAlignment.Center;
                    this.dataField.VAlign = VAlignment.Bottom;
                    break;
                case AcAlignment.acAlignmentMiddleCenter:
                    this.dataField.HAlign = HAlignment.Center;
                    this.dataField.VAlign = VAlignment.Middle;
                    break;
                case AcAlignment.acAlignmentMiddleLeft:
                    this.dataField.HAlign = HAlignment.Left;
                    this.dataField.VAlign = VAlignment.Middle;
                    break;
                case AcAlignment.acAlignmentMiddleRight:
                    this.dataField.HAlign = HAlignment.Right;
                    this.dataField.VAlign = VAlignment.Middle;
                    break;
                case AcAlignment.acAlignmentRight:
                    this.dataField.HAlign = HAlignment.Right;
                    this.dataField.VAlign = VAlignment.Bottom;
                    break;
                case AcAlignment.acAlignmentTopCenter:
                    this.dataField.HAlign = HAlignment.Center;
                    this.dataField.VAlign = VAlignment.Top;
                    break;
                case AcAlignment.acAlignmentTopLeft:
                    this.dataField.HAlign = HAlignment.Left;
                    this.dataField.VAlign = VAlignment.Top;
                    break;
                case AcAlignment.acAlignmentTopRight:
                    this.dataField.HAlign = HAlignment.Right;
                    this.dataField.VAlign = VAlignment.Top;
                    break;
            }
            return result;
        }

        #endregion

        #region Member Variables
        /// <summary>
        /// The point is readonly but changed in place by Translate, UpdatePosition and
        /// CopyValuesTo.
        /// </summary>
        private readonly Vector3 pointField;

        private readonly TextData dataField;

        private string textField;

        /// <summary>
        /// The Font is owned by this instance: it is created from dataField and disposed in Dispose
        /// and UpdateFont.
        /// </summary>
        private Font fontField;

        private double worldHeightField;

        private double worldWidthField;

        /// <summary>
        /// The text rotation is kept in radians, converted from the entity's degrees in the
        /// constructor.
        /// </summary>
        private double worldAngleField;

        private bool disposed;

        private const int CurrentVersion = 10;
        #endregion // Member Variables
    }
}
