using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// One dimension line of a measure (<see cref="BMeasure"/>): the distance between two measured
	/// points, drawn at the measure's distance from them with guide lines, end marks and the
	/// written length (and, when the measured object gives one, its height below the line).
	/// </summary>
	[Serializable]
	public class BMeasureLine : BaseObject
	{
		private Vector3 p1;
		private Vector3 p2;
		/// <summary>
		/// The height of the measured object, written below the length; negative for none.
		/// </summary>
		private double height;
		[NonSerialized]
		private BMeasure parent;

		/// <param name="parent">The measure the line belongs to.</param>
		/// <param name="view">The view the line is made for (the texts are measured in it).</param>
		/// <param name="p1">The first measured point.</param>
		/// <param name="p2">The second measured point.</param>
		/// <param name="height">The height of the measured object; negative for none.</param>
		/// <param name="properties">The properties of the measure (copied).</param>
		public BMeasureLine(BMeasure parent, IView view, Vector3 p1, Vector3 p2, double height, MeasureProperties properties)
			: base(parent != null ? parent.Document : null)
		{
			if (p1 == null)
				throw new BaseArgumentNullException("p1");
			if (p2 == null)
				throw new BaseArgumentNullException("p2");

			ObjectVersion = 1;
			this.p1 = new Vector3(p1);
			this.p2 = new Vector3(p2);
			this.height = height;
			this.transformation.Move(this.p1.MidPoint(this.p2));
			if (properties != null)
			{
				this.objectProps.Add((MeasureProperties)properties.Clone());
			}
			this.SetParent(parent);
			if (parent != null)
			{
				this.objectViewSpecific = parent.IsViewSpecific;
				this.drawingPriority = parent.DrawingPriority;
			}
		}

		public BMeasureLine(BMeasureLine source)
			: base(source)
		{
			this.p1 = new Vector3(source.p1);
			this.p2 = new Vector3(source.p2);
			this.height = source.height;
			this.SetParent(source.parent);
		}

		protected BMeasureLine(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.p1 = (Vector3)info.GetValue("P1", typeof(Vector3));
			this.p2 = (Vector3)info.GetValue("P2", typeof(Vector3));
			this.height = info.GetDouble("Height");
		}

		#region properties

		public Vector3 P1
		{
			get { return this.p1; }
		}

		public Vector3 P2
		{
			get { return this.p2; }
		}

		/// <summary>
		/// The measure the line belongs to.
		/// </summary>
		public BMeasure Parent
		{
			get { return this.parent; }
		}

		/// <summary>
		/// The properties the line is drawn with: those of its measure, else its own.
		/// </summary>
		public MeasureProperties Props
		{
			get
			{
				if (this.parent != null && this.parent.Props != null)
				{
					return this.parent.Props;
				}
				return this.objectProps.GetTypedObject(typeof(MeasureProperties)) as MeasureProperties;
			}
		}

		/// <summary>
		/// The object the drawing of the line belongs to: the multi measure of its measure, else
		/// the line itself.
		/// </summary>
		private BaseObject RepresentationOwner
		{
			get { return this.parent != null && this.parent.ParentMeasure != null ? this.parent.RepresentationOwner : this; }
		}

		#endregion

		/// <summary>
		/// Makes the measure the line's parent (the line references it).
		/// </summary>
		public void SetParent(BMeasure newParent)
		{
			if (this.parent == newParent)
			{
				return;
			}
			if (this.parent != null)
			{
				this.RemoveReferenceTo(this.parent);
			}
			this.parent = newParent;
			if (newParent != null)
			{
				this.AddReferenceTo(newParent);
			}
		}

		/// <summary>
		/// The angle a text along a line of this direction is written at: turned so that it reads
		/// from left to right or from bottom to top (between -90 and 90 degrees, -90 excluded).
		/// </summary>
		public static double GetMeasureTextAngle(Vector2 direction)
		{
			double angle = Math.Atan2(direction.y, direction.x);
			if (angle > Math.PI / 2.0 + Util.Epsilon)
			{
				angle -= Math.PI;
			}
			else if (angle <= -Math.PI / 2.0 + Util.Epsilon)
			{
				angle += Math.PI;
			}
			return angle;
		}

		#region representation

		private void InsertSegment(ViewMan2D viewMan, Vector2 a, Vector2 b, LineProperties lineProps)
		{
			Vector3 w1 = viewMan.ViewManCtoWC(new Vector3(a));
			Vector3 w2 = viewMan.ViewManCtoWC(new Vector3(b));
			ViewManSection section = viewMan as ViewManSection;
			V2DObjectBehaviorFlags flags = V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable;
			if (section != null)
			{
				section.InsertLineSegmentNoClip(this.RepresentationOwner, w1, w2, lineProps, flags);
			}
			else
			{
				viewMan.InsertLineSegment(this.RepresentationOwner, w1, w2, lineProps, flags);
			}
		}

		/// <summary>
		/// Draws the dimension line: the line at the measure's distance (running past its ends),
		/// a guide line and a mark at each end, the length above, on or below it and the height
		/// of the measured object on the other side.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			MeasureProperties props = this.Props;
			if (viewMan == null || props == null)
			{
				return;
			}
			if (this.IsViewSpecific != viewMan.PrefersViewSpecific)
			{
				return;
			}

			Vector2 s1 = new Vector2(viewMan.WCtoViewManC(this.p1));
			Vector2 s2 = new Vector2(viewMan.WCtoViewManC(this.p2));
			if (s1.NearEqual(s2))
			{
				return;
			}

			Vector2 direction = s2.SubtractNormalized(s1);
			bool onLeftSide = this.parent == null || this.parent.OnLeftSide;
			double distance = this.parent != null ? this.parent.Distance : 0.0;
			Vector2 side = onLeftSide ? direction.Perpendiculared() : direction.PerpendicularedRight();
			Vector2 d1 = s1.AddedToPoint(distance, side);
			Vector2 d2 = s2.AddedToPoint(distance, side);

			// the dimension line runs past both ends
			this.InsertSegment(viewMan, d1.AddedToPoint(props.ExtensionLength, direction.Inverted()),
				d2.AddedToPoint(props.ExtensionLength, direction), props.LineProps);

			foreach (Vector2 end in new Vector2[] { d1, d2 })
			{
				// the guide line crosses the dimension line
				this.InsertSegment(viewMan, end.AddedToPoint(props.GuideLength / 2.0, side.Inverted()),
					end.AddedToPoint(props.GuideLength / 2.0, side), props.GuideLineProps);
				this.InsertMargin(viewMan, end, direction, props);
			}

			// the length, written along the line
			double angle = GetMeasureTextAngle(direction);
			Vector2 textSide = new Vector2(-Math.Sin(angle), Math.Cos(angle));
			Vector2 middle = d1.MidPoint(d2);
			double length = this.p1.GetDistanceTo(this.p2);
			string text = props.GetFormatedText(length);
			V2DTextModifier modifier = props.TextModifier;
			props.TextModifier = null;
			this.InsertMeasureText(viewMan, middle, textSide, angle, text, modifier, props, props.TextBehavior);

			if (this.height >= 0.0)
			{
				string heightText = props.GetFormatedText(this.height);
				V2DTextModifier heightModifier = props.TextModifier;
				props.TextModifier = null;
				TextBehavior other = props.TextBehavior == TextBehavior.Bottom ? TextBehavior.Top : TextBehavior.Bottom;
				this.InsertMeasureText(viewMan, middle, textSide, angle, heightText, heightModifier, props, other);
			}
		}

		/// <summary>
		/// The mark at one end of the dimension line.
		/// </summary>
		private void InsertMargin(ViewMan2D viewMan, Vector2 end, Vector2 direction, MeasureProperties props)
		{
			double half = props.MarginLength / 2.0;
			Vector2 left = direction.Perpendiculared();
			switch (props.MarginStyle)
			{
				case MarginStyle.Line:
				case MarginStyle.BackSlash:
				{
					Vector2 tick = props.MarginStyle == MarginStyle.Line ? direction + left : direction.Inverted() + left;
					tick.Normalize();
					this.InsertSegment(viewMan, end.AddedToPoint(half, tick), end.AddedToPoint(half, tick.Inverted()), props.MarginLineProps);
					break;
				}
				case MarginStyle.Circle:
				case MarginStyle.Interior:
				{
					Poly2 circle = new Circle2(end, half).Discretize(32);
					FillProperties fill = props.MarginStyle == MarginStyle.Interior ?
						new FillProperties(FillStyle.Solid, props.MarginLineProps.LineColor) : FillProperties.Empty;
					viewMan.InsertPoly2(this.RepresentationOwner, circle, props.MarginLineProps, fill,
						V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
					break;
				}
				case MarginStyle.ArrowRight:
				case MarginStyle.ArrowClosed:
				{
					// the arrow points out of the line's middle toward its end
					Vector2 middle = new Vector2(viewMan.WCtoViewManC(this.p1.MidPoint(this.p2)));
					Vector2 outward = (end - middle) * direction < 0.0 ? direction.Inverted() : new Vector2(direction);
					Vector2 back = end.AddedToPoint(props.MarginLength, outward.Inverted());
					Vector2 a = back.AddedToPoint(half / 2.0, left);
					Vector2 b = back.AddedToPoint(half / 2.0, left.Inverted());
					if (props.MarginStyle == MarginStyle.ArrowClosed)
					{
						Poly2 arrow = new Poly2();
						arrow.Points.Add(new Vector2(end));
						arrow.Points.Add(a);
						arrow.Points.Add(b);
						arrow.Closed = true;
						viewMan.InsertPoly2(this.RepresentationOwner, arrow, props.MarginLineProps,
							new FillProperties(FillStyle.Solid, props.MarginLineProps.LineColor),
							V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
					}
					else
					{
						this.InsertSegment(viewMan, end, a, props.MarginLineProps);
						this.InsertSegment(viewMan, end, b, props.MarginLineProps);
					}
					break;
				}
			}
		}

		/// <summary>
		/// A text centred at the middle of the dimension line, above, on or below it.
		/// </summary>
		private void InsertMeasureText(ViewMan2D viewMan, Vector2 middle, Vector2 textSide, double angle,
			string text, V2DTextModifier modifier, MeasureProperties props, TextBehavior behavior)
		{
			TextProperties textProps = new TextProperties(props.TextProps);
			textProps.Text = text;
			IView view = viewMan.Count > 0 ? viewMan[0].View : null;
			double worldHeight = 0.0;
			double worldWidth = 0.0;
			if (!textProps.UpdateWorldDimensions(view, ref worldHeight, ref worldWidth))
			{
				return;
			}
			if (!textProps.TextData.Scaled)
			{
				worldHeight *= viewMan.Scale;
				worldWidth *= viewMan.Scale;
			}

			// a gap of a fifth of the text's height keeps the text off the line
			double gap = 0.2 * worldHeight;
			Vector2 position;
			VAlignment vAlign;
			switch (behavior)
			{
				case TextBehavior.Middle:
					position = new Vector2(middle);
					vAlign = VAlignment.Center;
					break;
				case TextBehavior.Bottom:
					position = middle.AddedToPoint(gap, textSide.Inverted());
					vAlign = VAlignment.Top;
					break;
				default:
					position = middle.AddedToPoint(gap, textSide);
					vAlign = VAlignment.Bottom;
					break;
			}

			Font font = textProps.Font;
			V2DText v2dText = new V2DText(position, text, font, worldHeight, worldWidth, textProps.TextData.Scaled,
				angle, textProps.Color, V2DText.GetLineCount(text), HAlignment.Center, vAlign,
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable, this.DrawingPriority);
			if (font != null)
			{
				font.Dispose();
			}
			v2dText.TextModifier = modifier;
			if (view != null)
			{
				v2dText.Tag = view;
			}
			viewMan.InsertV2DObject(this.RepresentationOwner, v2dText);
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		/// <summary>
		/// A dimension line is not changed alone: its measure is.
		/// </summary>
		public override BaseObject GetMutationParent(Modifications modification)
		{
			return this.parent;
		}

		#endregion

		#region mutation

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move(translation, createUndoEntry);
			this.p1.Translate(translation);
			this.p2.Translate(translation);
		}

		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			this.p1.Rotate(center, axis, angle);
			this.p2.Rotate(center, axis, angle);
		}

		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			base.Transform(matrix, createUndoEntry);
			this.p1.Transform(matrix);
			this.p2.Transform(matrix);
		}

		#endregion

		#region references / cloning / serialization

		/// <summary>
		/// After loading, the parent is the measure the line references.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			this.parent = null;
			foreach (IBaseObject referenced in this.ReferencedObjects)
			{
				BMeasure measure = referenced as BMeasure;
				if (measure != null)
				{
					this.parent = measure;
					break;
				}
			}
		}

		public override object Clone()
		{
			BMeasureLine obj = new BMeasureLine(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BMeasureLine(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("P1", this.p1);
			info.AddValue("P2", this.p2);
			info.AddValue("Height", this.height);
		}

		#endregion
	}
}
