using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// A text placed in the plan or in a view. The transformation's origin is the point the text
	/// hangs at (by the alignment of its <see cref="TextProperties"/>); the box is measured from the
	/// font each time the text is shown, scaled texts in world units, the others at their size on
	/// paper times the view's scale.
	/// </summary>
	[Serializable]
	public class BText : BaseObject, IGrapics2DElement
	{
		/// <summary>
		/// The height of the box the text was last shown in (world units for a scaled text,
		/// metres on paper otherwise).
		/// </summary>
		protected double rectHeight;

		/// <summary>
		/// The width of the box the text was last shown in.
		/// </summary>
		protected double rectWidth;

		/// <param name="doc">The document.</param>
		/// <param name="view">The view the text is measured for; null for the main window.</param>
		/// <param name="viewSpecific">Whether the text belongs to one view.</param>
		/// <param name="position">The point the text hangs at (world coordinates).</param>
		/// <param name="properties">The text and its font (copied).</param>
		public BText(Document doc, IView view, bool viewSpecific, Vector3 position, TextProperties properties)
			: base(doc)
		{
			if (position == null)
			{
				throw new BaseArgumentNullException("position");
			}
			if (properties == null)
			{
				throw new BaseArgumentNullException("properties");
			}

			ObjectVersion = 1;
			this.objectViewSpecific = viewSpecific;
			this.transformation.Move(position);
			TextProperties props = (TextProperties)properties.Clone();
			this.objectProps.Add(props);
			props.UpdateWorldDimensions(view, ref this.rectHeight, ref this.rectWidth);
		}

		public BText(BText source)
			: base(source)
		{
			this.rectHeight = source.rectHeight;
			this.rectWidth = source.rectWidth;
		}

		protected BText(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.rectHeight = info.GetDouble("RectHeight");
			this.rectWidth = info.GetDouble("RectWidth");
		}

		#region properties

		/// <summary>
		/// The text, its angle and its font.
		/// </summary>
		public TextProperties TextProps
		{
			get { return this.objectProps.GetTypedObject(typeof(TextProperties)) as TextProperties; }
		}

		/// <summary>
		/// The point the text hangs at (world coordinates).
		/// </summary>
		public Vector3 Position
		{
			get { return this.transformation.Matrix.Origin; }
		}

		#endregion

		#region representation

		/// <summary>
		/// The box of the text in the view manager's world units.
		/// </summary>
		protected void GetWorldBox(ViewMan2D viewMan, out double worldHeight, out double worldWidth)
		{
			TextProperties props = this.TextProps;
			IView view = viewMan != null && viewMan.Count > 0 ? viewMan[0].View : null;
			props.UpdateWorldDimensions(view, ref this.rectHeight, ref this.rectWidth);
			worldHeight = this.rectHeight;
			worldWidth = this.rectWidth;
			if (!props.TextData.Scaled && viewMan != null)
			{
				worldHeight *= viewMan.Scale;
				worldWidth *= viewMan.Scale;
			}
		}

		/// <summary>
		/// A text that does not belong to a view is shown in the top view only.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if (viewMan == null)
			{
				return;
			}
			if (!this.IsViewSpecific && !(viewMan is ViewManTopView))
			{
				return;
			}

			TextProperties props = this.TextProps;
			if (props == null)
			{
				return;
			}

			double worldHeight;
			double worldWidth;
			this.GetWorldBox(viewMan, out worldHeight, out worldWidth);
			viewMan.InsertText(this, this.Position, props, worldHeight, worldWidth,
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable,
				this.DrawingPriority);
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		/// <summary>
		/// The box of the text in the views it is shown in (see <see cref="Insert2DRep"/>).
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			if (!this.IsViewSpecific && !(viewMan is ViewManTopView))
			{
				return base.GetPoly2D(viewMan);
			}

			TextProperties props = this.TextProps;
			double worldHeight;
			double worldWidth;
			this.GetWorldBox(viewMan, out worldHeight, out worldWidth);
			V2DText text = new V2DText(new Vector2(this.Position), props.Text, null, worldHeight, worldWidth,
				props.TextData.Scaled, props.Angle, props.Color, props.LineCount,
				props.TextData.HAlign, props.TextData.VAlign, V2DObject.defaultBehaviorFlags, this.DrawingPriority);
			Poly2 poly = new Poly2();
			foreach (Vector2 corner in text.GetCorners())
			{
				poly.Points.Add(corner);
			}
			poly.Closed = true;
			return poly;
		}

		#endregion

		#region mutation

		/// <summary>
		/// A text lies in its drawing plane: it turns about the plane's normal only.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.RotateX | Modifications.RotateY))
			{
				return false;
			}
			return base.IsMutableBy(modification);
		}

		/// <summary>
		/// Turning about the z axis turns the text's base line as well.
		/// </summary>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			TextProperties props = this.TextProps;
			if (props != null && axis != null && Util.NearZero(axis.x) && Util.NearZero(axis.y) && !Util.NearZero(axis.z))
			{
				props.Angle += axis.z > 0.0 ? angle : -angle;
			}
			base.Rotate(center, axis, angle, createUndoEntry);
		}

		public void RotateInViewPlane(Vector3 center, double angle)
		{
			this.Rotate(center, Vector3.unitZ, angle, false);
		}

		#endregion

		#region cloning / serialization

		public override object Clone()
		{
			BText obj = new BText(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BText(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("RectHeight", this.rectHeight);
			info.AddValue("RectWidth", this.rectWidth);
		}

		#endregion
	}
}
