using System;

using System.Runtime.Serialization;
using System.Security.Permissions;

using Brivelin.CyCore;
using Brivelin.CyCore.Expressions;
using Brivelin.CyCore.V2D;
using Brivelin.CyCore.Text;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.PrilaZo;
using Brivelin.CyVisu.Diagram;
using Brivelin.CyVisu.Visualization;

namespace Brivelin.CyAEC.Elements.Openings {
	/// <summary>
	/// A measure text showing the width of an opening.
	/// </summary>
	[Serializable()]
	public class BOpeningMeasureText : BChildText {

		/// <summary>
		/// GetObjectData in this class writes only autoPlaced, so rotation is not stored here and
		/// is 0 after deserialization.
		/// </summary>
		double rotation = 0;

		bool autoPlaced = true;
		
		public BOpeningMeasureText(Document doc, BaseObject parentObject, IView view,
			TextProperties properties, int childIndex)
			: base(doc, parentObject, view, properties, true, typeof(BOpeningMeasureText), 0, childIndex) {
		}

		public BOpeningMeasureText(BOpeningMeasureText source)
			: base(source) {
		}

		/// <summary>
		/// Rotation of the whole text in radians.
		/// </summary>
		public double Rotation {
			get { return rotation; }
			set { rotation = value; }
		}

		public override Object Clone() {
			BOpeningMeasureText result = new BOpeningMeasureText(this);
			// A clone gets a new guid so GetTwinBOpeningMeasureText can tell it apart from its
			// source. CloneUndo keeps the guid so the undo copy stands for the same object.
			result.objectGuid = Guid.NewGuid();
			return result;
		}

		/// <summary>
		/// Needed by the Undo-/Redo-Manager.
		/// </summary>
		public override Object CloneUndo() {
			BOpeningMeasureText result = new BOpeningMeasureText(this);
			return result;
		}

		public override string GetTypeName(TypeNameCase nameCase) {
			switch (nameCase) {
				case TypeNameCase.Singular:
					return Resources.Strings.strOpeningMeasureTextSingular;
				case TypeNameCase.Plural:
					return Resources.Strings.strOpeningMeasureTextPlural;
				case TypeNameCase.Genetive:
					return Resources.Strings.strOpeningMeasuretextGenetive;
				default:
					return base.GetTypeName(nameCase);
			}
		}

		public override void Insert2DRep(ViewMan2D viewMan) {
			// && binds tighter than ||, so section views always return here, whether or not Parent
			// is set.
			if (Parent != null && !viewMan.IsObjectVisible(Parent) || viewMan is ViewManSection) // Exception scenario: Don't draw child in section!
				return;
			
			BaseOpening parentOpening = Parent as BaseOpening;
			if (parentOpening == null)
				return;

			bool isParentDoor = parentOpening is BaseDoor;
			OpeningRepresentationProperties openingProps = parentOpening.Properties.GetTypedObject(typeof(OpeningRepresentationProperties), true) as OpeningRepresentationProperties;
			if (openingProps == null)
				return;
			
			const double MEASURETEXT_TO_MEASURELINE_OFFSET = 0.05;
			BaseWall parentWall = parentOpening.Parent as BaseWall;
			// Unscaled text takes rectWidth times the view scale. An auto line is this height plus
			// 0.05, e.g. 0.3 gives 0.35.
			double measureTextHeight = openingProps.MeasureTextProps.TextData.Scaled ? rectWidth : viewMan.Scale * rectWidth;			
            double measureLineLength = openingProps.AutoMeasureLineLength ? measureTextHeight + MEASURETEXT_TO_MEASURELINE_OFFSET : openingProps.MeasureLineLength;
            // Kept before the wall adjustments below, because extensionLength must be based on the
            // unadjusted length.
            double originalMeasureLineLength = measureLineLength;
			double translation = 0;

			if (parentWall != null) { // Measures inside walls! 
				if (!isParentDoor) {
					if (openingProps.MeasurelineRep == OpeningRepresentationProperties.MeasureLineRepresentation.Inside) {
						// With auto length 0.35 and wall 0.3, Inside starts at y 0.15, Outside at
						// -0.15 and the default at 0. All three end at y -0.5.
						translation = -parentWall.Thickness / 2;
						if (openingProps.AutoMeasureLineLength) measureLineLength += parentWall.Thickness; // It needs to be longer as the wall is not in the way.
						else measureLineLength -= parentWall.Thickness; // Shorten measure line as it must ritch till edge of wall!
					} else if (openingProps.MeasurelineRep == OpeningRepresentationProperties.MeasureLineRepresentation.Outside) {
						translation = parentWall.Thickness / 2;
					} else {
						measureLineLength += parentWall.Thickness / 2;
					}
				} else { // It's a door -> no rotation for wall thickness...
					// A door line runs from +L/2 to -L/2, centred on the opening origin.
					translation = -measureLineLength / 2;
				}
			}

			measureLineLength = openingProps.InverseMeasureLineDir ? -measureLineLength : measureLineLength;
			if (openingProps.InverseMeasureLineDir && !isParentDoor)
				translation *= -1;

			Line2 measureLine = new Line2(new Vector2(0, -translation), new	Vector2(0, -(measureLineLength + translation)));
			Vector3 adjustment = new	Vector3();

			if (!isParentDoor && parentWall != null)
				adjustment.y = -parentWall.Thickness / 2;

			// Nun noch einstellen wie der Text auszusehen hat...
			if( ChildTextProps.AutoPlace) {
				double extensionLength = originalMeasureLineLength - measureTextHeight - MEASURETEXT_TO_MEASURELINE_OFFSET;

				if (!isParentDoor) {
					// Text 0.3 in wall 0.3 gives 0.15 + 0.05 + 0.15 = 0.35 from the opening axis.
					double translationOfMeasureText = measureTextHeight / 2 + MEASURETEXT_TO_MEASURELINE_OFFSET;
					if (parentWall != null) 
						translationOfMeasureText += parentWall.Thickness / 2;

					// The own transformation is undone so the Move below acts in the opening's
					// local frame. The opening's matrix is applied again afterwards, so this order
					// must be kept.
					Transform(Transformation.Matrix.Inverse(), false);
					parentOpening.RefNormal.Normalize();
					// Translate texts a little bit for the 'unit' placement!
					if (openingProps.ehl != null && ChildTextIndex == 1 && openingProps.SuperscriptLastPlace==true) {
						bool isRefNormalNegative = new Vector2(parentOpening.RefNormal).IsNegative();
							
						// Shifts the unit text sideways by a quarter of the scaled text height.
						// The sign follows RefNormal and the flipped direction.
						if (isRefNormalNegative && !openingProps.InverseMeasureLineDir || !isRefNormalNegative && openingProps.InverseMeasureLineDir)
								adjustment.x = rectHeight * viewMan.Scale / 4;
						else
                			adjustment.x = -rectHeight * viewMan.Scale / 4;
					}

					adjustment.y = -(translationOfMeasureText + (extensionLength>0 ? extensionLength : 0));
					autoPlaced = true;
					Move(adjustment, false);
					autoPlaced = false;

					// Translate texts a little bit for the 'unit' placement!
					if (openingProps.ehl != null && ChildTextIndex == 1 && openingProps.SuperscriptLastPlace == true) {
						if (parentOpening.RefNormal.y < 0)
							adjustment.x = -rectHeight * viewMan.Scale / 4;
						else
							adjustment.x = rectHeight * viewMan.Scale / 4;
					}
					Transform(parentOpening.Transformation.Matrix, false);
					if (openingProps.InverseMeasureLineDir) {
						// Rotates the text half a turn about the opening origin, so it ends up on
						// the flipped side.
						transformation.Rotate(parentOpening.Transformation.ExtractTranslate(), Vector3.unitZ, Math.PI);
					}
					this.ChildTextProps.AutoPlace = true; // To set autoAlign/autoAngle...
				}
			} else {
				// KLP-7269: Angle wasn't initialized, because "neuer Text" dialog was opened with only one opening in wall:
				if (Parent is IChildTextProvider && Math.Abs(TextProps.Angle) < Const.geometryPrecision) {
					// Any angle near zero counts as unset, so a deliberate angle of 0 is also
					// replaced by the auto angle.
					TextProps.Angle = ((IChildTextProvider)Parent).GetAutoAngle(this.childTextIndex);
				}
			}
			
			// Align measure lines if one line is in between other measure lines (to reduce visual clutter):
			// Aber nur, wenn der andere auch Automatische Masslinienplatzierung hat! KLP 3663/220
			BOpeningMeasureText twin = GetTwinBOpeningMeasureText();
			if (twin != null && twin.ChildTextProps.AutoPlace) {
				double twinRectHeight = rectHeight;
				double twinRectWidth = rectWidth;
				twin.TextProps.UpdateWorldDimensions(viewMan.View, ref twinRectHeight, ref twinRectWidth);

				double twinTextHeight = openingProps.MeasureTextProps.TextData.Scaled ? twinRectWidth : viewMan.Scale * twinRectWidth;
				double maxLineLength = measureTextHeight < twinTextHeight ? twinTextHeight : measureTextHeight;
				if (!openingProps.AutoMeasureLineLength && measureLine.Length > Const.geometryPrecision && measureLine.Length < maxLineLength) 
					measureLine.Extend(0, maxLineLength - measureLine.Length);
			}

			// Create and insert lines and text:
			if (ChildTextIndex == 1) {
				V2DLine line = new V2DLine(measureLine, openingProps.MeasureLineProps, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
				line.Transform(parentOpening.Transformation.Matrix);
				line.DrawAlwaysNormal = true;
				viewMan.InsertV2DObject(this, line);
			}
			V2DText text = new V2DText(new Vector2(viewMan.WCtoViewManC(transformation.Matrix.Origin)), TextProps.Text, TextProps.Font, rectHeight,
				rectWidth, TextProps.TextData.Scaled, TextProps.Angle, openingProps.MeasureTextProps.Color, TextProps.LineCount,
				TextProps.TextData.HAlign, TextProps.TextData.VAlign, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable, 10);
			text.TextModifier = openingProps.ehl;
			viewMan.InsertV2DObject(this, text);
		}

		/// <summary>
		/// Gets the measure text belonging to the same doors/windows. 
		/// NOTE: This is the second MeasureText and will only work because there are only TWO measure texts!
		/// </summary>
		private BOpeningMeasureText GetTwinBOpeningMeasureText() {
			// Returns the first other measure text with the same parent. This is correct only
			// while a parent has exactly two.
			if (objectFoil == null) return null;
			foreach (IBaseObject child in objectFoil.BaseObjectList) {
				BOpeningMeasureText twin = child as BOpeningMeasureText;
				if (twin != null && twin.Parent == this.Parent && twin.ObjectGuid != this.ObjectGuid) {
					return twin;
				}
			}
			return null;
		}

		public override void OnDeserializationFinished() {
			base.OnDeserializationFinished ();
			if (Parent is IChildTextProvider) {
				// Alignment is always taken from the parent. The angle is reset only for
				// auto-placed texts.
				if (ChildTextProps.AutoPlace)
					TextProps.Angle = ((IChildTextProvider)Parent).GetAutoAngle(childTextIndex);
				TextProps.TextData.HAlign = ((IChildTextProvider)Parent).GetAutoHAlign(childTextIndex);
				TextProps.TextData.VAlign = ((IChildTextProvider)Parent).GetAutoVAlign(childTextIndex);
			}	
		}

		public override void Move(Vector3 translation, bool createUndoEntry) {
			base.Move(translation, createUndoEntry);
		}

		#region Serialization

		/// <summary>
		/// Serialization constructor.
		/// </summary>	
		protected BOpeningMeasureText(SerializationInfo b, StreamingContext c)
			: base (b, c) {
			try {
				// Older files lack this key, so GetBoolean throws and the default is used.
				autoPlaced = b.GetBoolean("autoPlaced");
			} catch {
				autoPlaced = true; // That's the define, older files will be adjusted upon opening.
			}
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			base.GetObjectData(info, context);
			info.AddValue("autoPlaced", autoPlaced);
		}
		#endregion
	}
}
