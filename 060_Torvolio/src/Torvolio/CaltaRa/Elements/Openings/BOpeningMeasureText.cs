/*
 * Draws an opening's measure text into 2D views and, for child index 1, the measure line beside
 * it. Insert2DRep builds the line from the opening's representation properties and the host wall
 * thickness. In auto-place mode it moves the text into the parent's local frame, offsets it next
 * to the line, and then re-applies the parent's transformation. It pairs with a sibling measure
 * text of the same opening: the sibling's width sets a minimum line length, and formatting applied
 * to one text is copied to the other. The autoPlaced flag is serialized, and the auto angle and
 * alignment are restored after loading.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Resources;

namespace Torvolio.CaltaRa.Elements.Openings
{
    [Serializable]
    public class BOpeningMeasureText : BChildText
    {
        public double Rotation
        {
            get
            {
                return rotation;
            }
            set
            {
                rotation = value;
            }
        }

        private double rotation;

        /// <summary>
        /// Starts true and is persisted under "autoPlaced". In Insert2DRep it is true only for the
        /// duration of the auto-placement Move call.
        /// </summary>
        private bool autoPlaced = true;

        /// <summary>
        /// childIndex selects which of the parent's texts this is; index 1 is also the one that
        /// draws the measure line.
        /// </summary>
        public BOpeningMeasureText(Document doc, BaseObject parentObject,
          IView view, TextProperties properties, int childIndex) :
          base(doc, parentObject, view, properties, true, typeof(BOpeningMeasureText), 0, childIndex)
        {
        }

        public BOpeningMeasureText(BOpeningMeasureText source)
          : base(source)
        {
        }

        protected BOpeningMeasureText(SerializationInfo info, StreamingContext context)
          : base(info, context)
        {
            // GetBoolean throws when the key is absent, so the catch leaves the flag at its
            // default of true.
            try
            {
                autoPlaced = info.GetBoolean("autoPlaced");
            }
            catch
            {
                autoPlaced = true; // for serialized files from older CyArch version
            }
        }

        /// <summary>
        /// The copy gets a fresh Guid, so GetOtherHeigthMeasureText treats it as a separate text
        /// and not as the source.
        /// </summary>
        public override object Clone()
        {
            var cl = new BOpeningMeasureText(this);
            cl.objectGuid = Guid.NewGuid();

            return cl;
        }

        /// <summary>
        /// Unlike Clone, the Guid is kept so the undo copy stands for the same object.
        /// </summary>
        public override object CloneUndo()
        {
            var cl = new BOpeningMeasureText(this);
            return cl;
        }

        /// <summary>
        /// Returns a localized string representation for this type of object.
        /// </summary>
        /// <returns>Localized string.</returns>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            // Only the three listed cases have opening-specific strings; any other case falls back
            // to the base name.
            switch (nameCase)
            {
                default:
                    return base.GetTypeName(nameCase);
                case TypeNameCase.Singular:
                    return Strings.strOpeningMeasureTextSingular;
                case TypeNameCase.Plural:
                    return Strings.strOpeningMeasureTextPlural;
                case TypeNameCase.Genetive:
                    return Strings.strOpeningMeasuretextGenetive;
            }
        }

        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // && binds tighter than ||, so section views are always skipped, and other views are
            // skipped when the parent is hidden.
            if(Parent is not null && !viewMan.IsObjectVisible(Parent) || viewMan is ViewManSection) return;

            if(Parent is not BaseOpening parent) return;
            
            var other = GetOtherHeigthMeasureText();

            string text = parent.GetAutoText(ChildTextIndex);
            bool isDoor = parent is BaseDoor;

            // With no OpeningRepresentationProperties on the parent, nothing is drawn.
            if(parent.Properties.GetTypedObject(typeof(OpeningRepresentationProperties), true) is not OpeningRepresentationProperties props)
                return;

            const double gap = 0.05; // distance from measure line to text

            // Refreshes the inherited rectHeight/rectWidth fields for this view before any sizes
            // are derived from them.
            TextProps.UpdateWorldDimensions(viewMan.View, ref rectHeight, ref rectWidth);
            var wallOpening = parent.Parent as BaseWall;
            // Unscaled text is multiplied by the view scale, e.g. rectWidth 0.01 at scale 50 gives
            // width 0.5.
            double width = props.MeasureTextProps.TextData.Scaled ? rectWidth : viewMan.Scale * rectWidth;
            // Auto length is the text width plus the gap, e.g. 0.5 + 0.05 = 0.55; otherwise the
            // fixed length from the properties is used.
            double measureLineLength = props.AutoMeasureLineLength ?
              width + gap :
              props.MeasureLineLength;
            // Kept separately because it drives the text position below; only a manual Inside line
            // shortens it.
            double otherLineLength = measureLineLength;
            double globalOfs = 0; // length of offset from opening start point to measure line start point
            if (wallOpening != null)
            {
                if(!isDoor)
                {
                    // Inside: the line starts half a wall inward, and an auto line grows by the
                    // full thickness, e.g. thickness 0.3 turns 0.55 into 0.85 with globalOfs
                    // −0.15.
                    if (props.MeasurelineRep == OpeningRepresentationProperties.MeasureLineRepresentation.Inside)
                    {
                        globalOfs = -wallOpening.Thickness / 2;
                        if (props.AutoMeasureLineLength) measureLineLength += wallOpening.Thickness;
                        else otherLineLength -= wallOpening.Thickness;
                    }
                    else if(props.MeasurelineRep == OpeningRepresentationProperties.MeasureLineRepresentation.Outside)
                        globalOfs = wallOpening.Thickness / 2;
                    else // at wall center
                        measureLineLength += wallOpening.Thickness / 2;
                }
                else
                {
                    // Doors centre the line on the opening origin: with length L it runs from y =
                    // L/2 to y = −L/2.
                    globalOfs = -measureLineLength / 2;
                }
            }

            measureLineLength = props.InverseMeasureLineDir ? -measureLineLength : measureLineLength;

            // Doors keep their offset; windows mirror it along with the length.
            if (props.InverseMeasureLineDir && !isDoor) globalOfs *= -1;

            // The line runs along local y from −globalOfs to −(length + globalOfs), e.g. from 0.15
            // to −0.7 for the Inside case above.
            var measureLine =
                new Line2(
                    new Vector2(0, -globalOfs),
                    new Vector2(0, -(measureLineLength + globalOfs)));

            var ofs = new Vector3();

            // Default offset for windows in a wall is half a wall thickness; the auto-place branch
            // overwrites it.
            if (!isDoor && wallOpening != null)
            {
                ofs.y = -wallOpening.Thickness / 2;
            }

            if (ChildTextProps.AutoPlace)
            {
                // The part of the line not covered by the text, e.g. 1.0 − 0.5 − 0.05 = 0.45; it
                // is used only when positive.
                var textPos = otherLineLength - width - gap;

                var textMoveDist = width / 2 + gap;

                if(wallOpening != null)
                    textMoveDist += wallOpening.Thickness / 2;
                
                // Undoes the current transformation first, so each redraw recomputes the placement
                // from scratch and does not add to the previous one.
                Transform(Transformation.Matrix.Inverse(), false);

                if(props.MeasureTextModifier != null)
                {
                    if(ChildTextIndex == 1 && props.SuperscriptLastPlace)
                    {
                        var oWall = parent.Parent as BaseWall;
                        double wallAngle = 0;
                        if (oWall != null) wallAngle = oWall.CenterLine.Angle;

                        // The opening's normal, rotated by the negative wall angle, is expressed
                        // relative to the wall; IsNegative on it decides isLeft.
                        var dir = new Vector3(parent.RefNormal);

                        if(oWall != null)
                            dir.RotateZ(-oWall.CenterLine.Angle);

                        bool isLeft = new Vector2(dir).IsNegative();

                        // A quarter of the text height in world units, used as a sideways shift.
                        var dist = (TextProps.TextData.Scaled ? rectHeight : rectHeight * viewMan.Scale) / 4;
                        // The shift is positive exactly when isLeft differs from
                        // InverseMeasureLineDir, e.g. left with no inversion gives +dist.
                        ofs.x = (isLeft && !props.InverseMeasureLineDir ||
                                !isLeft && props.InverseMeasureLineDir) ? dist : -dist;
                    }
                }

                // E.g. width 0.5, gap 0.05 and thickness 0.3 give textMoveDist 0.45, and with
                // textPos 0.45 the text sits at y = −0.9.
                if (!isDoor)
                    ofs.y = -(textMoveDist + (textPos > 0 ? textPos : 0));

                autoPlaced = true;
                Move(ofs, false);
                autoPlaced = false;

                // Re-applies the parent's matrix so the text follows the opening. An inverted
                // window line is also turned 180° about the parent's translation point.
                Transform(parent.Transformation.Matrix, false);
                if (!isDoor && props.InverseMeasureLineDir)
                    transformation.Rotate(
                      Parent.Transformation.ExtractTranslate(),
                      Vector3.unitZ,
                      Math.PI);
                ChildTextProps.AutoPlace = true;
            }
            else if (Parent is IChildTextProvider manager && Util.Abs(TextProps.Angle) < 1E-5)
            {
                // Manual placement keeps the user's angle and takes the provider's auto angle only
                // when the angle is effectively zero.
                TextProps.Angle = manager.GetAutoAngle(ChildTextIndex);
            }
            // A fixed-length, non-empty line shorter than the wider of the two texts is extended
            // by the difference, e.g. 0.4 with widths 0.5 and 0.6 grows by 0.2.
            if (other != null && other.ChildTextProps.AutoPlace)
            {
                double otherHeight = 0, otherWidth = 0;
                other.TextProps.UpdateWorldDimensions(viewMan.View, ref otherHeight, ref otherWidth);
                double otherWidthPixels = props.MeasureTextProps.TextData.Scaled ? otherWidth : viewMan.Scale * otherWidth;
                double minLength = width < otherWidthPixels ? otherWidthPixels : width;
                if (!props.AutoMeasureLineLength && measureLine.Length > 1E-5 &&
                    measureLine.Length < minLength)
                    measureLine.Extend(0, minLength - measureLine.Length);
            }

            // Only index 1 inserts the line, so the two sibling texts do not both draw it.
            if (ChildTextIndex == 1)
            {
                // Insert the measure line
                var line = new V2DLine(measureLine, props.MeasureLineProps, V2DObjectBehaviorFlags.Default);
                // The line is built in the parent's local frame and moved into place with the
                // parent's matrix.
                line.Transform(Parent.Transformation.Matrix);
                line.DrawAlwaysNormal = true;
                viewMan.InsertV2DObject(this, line);
            }

            // Insert the text
            var textPos2 = new Vector2(
              viewMan.WCtoViewManC(transformation.Matrix.Origin));

            // The text is anchored at this object's transformed origin, converted into
            // view-manager coordinates; the font object is created first.
            TextProps.CreateFontObject();
            var t = new V2DText(textPos2, TextProps.Text, TextProps.Font,
                rectHeight, rectWidth, TextProps.TextData.Scaled,
                TextProps.Angle, props.MeasureTextProps.Color,
                TextProps.LineCount, TextProps.TextData.HAlign, TextProps.TextData.VAlign,
                V2DObjectBehaviorFlags.Default, DrawingPriority);
            t.TextModifier = props.MeasureTextModifier;

            viewMan.InsertV2DObject(this, t);
        }

        /// <summary>
        /// Returns the first measure text in the same foil group that has the same parent and a
        /// different Guid. It returns null when there is no foil or no such text.
        /// </summary>
        private BOpeningMeasureText GetOtherHeigthMeasureText()
        {
            if (objectFoil == null)
                return null;
            foreach (var obj in ((BGroup)objectFoil).BaseObjectList)
            {
                var text = obj as BOpeningMeasureText;
                if (text != null && text.Parent == Parent &&
                    text.ObjectGuid != ObjectGuid)
                    return text;
            }
            return null;
        }

        /// <summary>
        /// After loading, alignment and (when auto-placed) angle are re-derived from the parent's
        /// provider and not from stored values.
        /// </summary>
        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();

            if (Parent is IChildTextProvider textManager)
            {
                if (ChildTextProps.AutoPlace)
                    TextProps.Angle = textManager.GetAutoAngle(ChildTextIndex);
                TextProps.TextData.HAlign = textManager.GetAutoHAlign(ChildTextIndex);
                TextProps.TextData.VAlign = textManager.GetAutoVAlign(ChildTextIndex);
            }
        }

        /// <summary>
        /// Writes the key read back by the serialization constructor.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("autoPlaced", autoPlaced);
        }

        /// <summary>
        /// Pushes this text's formatting into the opening's MeasureTextProps and into the sibling
        /// text. The sibling keeps its own alignments and is removed from the view managers and
        /// reinserted so its drawing is rebuilt.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            if(Parent is BaseOpening parent && parent.Properties.GetTypedObject(typeof(OpeningRepresentationProperties), true) is OpeningRepresentationProperties props)
                props.MeasureTextProps.TextData.CopyValuesFrom(TextProps.TextData);

            var other = GetOtherHeigthMeasureText();
            if (other != null)
            {
                var hAlign = other.TextProps.TextData.HAlign;
                var vAlign = other.TextProps.TextData.VAlign;
                Document.ViewManRemove(other, false);
                other.TextProps.TextData.CopyValuesFrom(TextProps.TextData);
                other.TextProps.CreateFontObject();
                other.TextProps.TextData.VAlign = vAlign;
                other.TextProps.TextData.HAlign = hAlign;
                Document.ViewManInsert(other, false);
            }
        }

        /// <summary>
        /// When the sending opening has WindowRepresentationProperties with ShowMeasure off, a text
        /// placed on a foil removes itself from the document. Openings without those properties do
        /// not trigger removal.
        /// </summary>
        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            base.OnBaseObjectNotification(eventArgs);
            if (eventArgs.Sender is BaseOpening parent)
            {
                var prop = parent.Properties.GetTypedObject(typeof(WindowRepresentationProperties)) as WindowRepresentationProperties;
                if (prop is not null && !prop.ShowMeasure && Foil is not null)
                {
                    objectDocument.Remove(this);
                }
            }
        }
    }
}
