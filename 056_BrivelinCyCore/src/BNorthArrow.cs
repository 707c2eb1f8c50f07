using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyCore.V2D;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The north arrow of a document: it shows in the plan where north is (the direction the
	/// sun positions, solar plants... are computed from). Its <see cref="NorthArrowProperties"/>
	/// hold where it stands, the direction of north and its size; it is drawn as a split arrow
	/// with an "N" at its tip.
	/// </summary>
	[Serializable]
	public class BNorthArrow : BaseObject
	{
		public BNorthArrow(Document doc)
			: base(doc)
		{
			ObjectVersion = 1;
			NorthArrowProperties defaults = Application.BaseProps != null ?
				Application.BaseProps.FindBaseProperties(typeof(BNorthArrow), 0) as NorthArrowProperties : null;
			this.objectProps.Add(defaults != null ? (NorthArrowProperties)defaults.Clone() : new NorthArrowProperties());
			this.UpdateTransformation();
		}

		public BNorthArrow(BNorthArrow source)
			: base(source)
		{
		}

		protected BNorthArrow(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// The first north arrow of the document; null when it has none.
		/// </summary>
		public static BNorthArrow FindNorthArrow(Document doc)
		{
			if (doc == null || doc.DocumentGroup == null)
			{
				return null;
			}
			foreach (BFoil foil in doc.DocumentGroup.BaseObjectList)
			{
				if (foil == null)
				{
					continue;
				}
				foreach (BaseObject baseObject in foil.BaseObjectList)
				{
					BNorthArrow northArrow = baseObject as BNorthArrow;
					if (northArrow != null)
					{
						return northArrow;
					}
				}
			}
			return null;
		}

		public NorthArrowProperties Props
		{
			get { return this.objectProps.GetTypedObject(typeof(NorthArrowProperties)) as NorthArrowProperties; }
		}

		/// <summary>
		/// The direction of north in the plan (unit vector): y turned clockwise by the rotation, the
		/// way the transformation's RotateZ turns the arrow.
		/// </summary>
		public Vector2 NorthDirection
		{
			get
			{
				double rotation = this.Props != null ? this.Props.Rotation : 0.0;
				return new Vector2(Math.Sin(rotation), Math.Cos(rotation));
			}
		}

		/// <summary>
		/// Lets the handler hear of every change of the arrow (3D views follow the direction of
		/// north with their sun).
		/// </summary>
		public void DelegateAddToEvent(BaseObjectEventHandler handler)
		{
			this.BaseObjectModified += handler;
		}

		public void DelegateRemoveFromEvent(BaseObjectEventHandler handler)
		{
			this.BaseObjectModified -= handler;
		}

		/// <summary>
		/// Places the transformation at the arrow's position, turned by its rotation.
		/// </summary>
		private void UpdateTransformation()
		{
			NorthArrowProperties props = this.Props;
			if (props == null)
			{
				return;
			}
			this.transformation.Reset();
			this.transformation.RotateZ(props.Rotation);
			this.transformation.Move(new Vector3(props.Position.x, props.Position.y, 0.0));
		}

		#region representation

		/// <summary>
		/// The arrow in the top view: a slim arrow along the north direction, its left half
		/// filled, and an "N" beyond its tip.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			NorthArrowProperties props = this.Props;
			if (viewMan == null || props == null || !(viewMan is ViewManTopView))
			{
				return;
			}

			Vector2 center = new Vector2(props.Position);
			Vector2 north = this.NorthDirection;
			Vector2 east = new Vector2(north.y, -north.x);
			double halfWidth = 0.5 * props.Size.x;
			double halfHeight = 0.5 * props.Size.y;

			Vector2 tip = center.AddedToPoint(halfHeight, north);
			Vector2 tail = center.AddedToPoint(halfHeight, north.Inverted());
			Vector2 left = tail.AddedToPoint(halfWidth, east.Inverted());
			Vector2 right = tail.AddedToPoint(halfWidth, east);
			Vector2 notch = center.AddedToPoint(0.5 * halfHeight, north.Inverted());

			V2DObjectBehaviorFlags flags = V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable;
			LineProperties lineProps = new LineProperties(LineStyle.Solid, 0.0f, Color.Black);

			Poly2 leftHalf = new Poly2();
			leftHalf.Points.Add(tip);
			leftHalf.Points.Add(left);
			leftHalf.Points.Add(notch);
			leftHalf.Closed = true;
			viewMan.InsertPoly2(this, Project(viewMan, leftHalf), lineProps, new FillProperties(FillStyle.Solid, Color.Black), flags, this.DrawingPriority);

			Poly2 rightHalf = new Poly2();
			rightHalf.Points.Add(tip);
			rightHalf.Points.Add(notch);
			rightHalf.Points.Add(right);
			rightHalf.Closed = true;
			viewMan.InsertPoly2(this, Project(viewMan, rightHalf), lineProps, new FillProperties(FillStyle.Solid, Color.White), flags, this.DrawingPriority);

			// the "N" stands beyond the tip, upright in the direction of north, drawn in lines as the arrow's
			// outline (the north arrow page's preview recolours the line of each of the arrow's objects)
			double letterHeight = 0.3 * props.Size.y;
			Vector2 letterPosition = tip.AddedToPoint(0.1 * props.Size.y, north);
			Vector2 bottomLeft = letterPosition.AddedToPoint(0.3 * letterHeight, east.Inverted());
			Vector2 bottomRight = letterPosition.AddedToPoint(0.3 * letterHeight, east);
			Vector2[] strokes = { bottomLeft, bottomLeft.AddedToPoint(letterHeight, north), bottomRight, bottomRight.AddedToPoint(letterHeight, north) };
			for (int i = 1; i < strokes.Length; i++)
			{
				viewMan.InsertLineSegment(this, new Vector3(strokes[i - 1].x, strokes[i - 1].y, 0.0), new Vector3(strokes[i].x, strokes[i].y, 0.0), lineProps, flags, this.DrawingPriority);
			}
		}

		/// <summary>
		/// A polygon of the plan in the view manager's coordinates.
		/// </summary>
		private static Poly2 Project(ViewMan2D viewMan, Poly2 poly)
		{
			Poly2 result = new Poly2();
			foreach (Vector2 point in poly.Points)
			{
				result.Points.Add(new Vector2(viewMan.WCtoViewManC(new Vector3(point.x, point.y, 0.0))));
			}
			result.Closed = poly.Closed;
			return result;
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		/// <summary>
		/// The arrow's scene node: it stands where the arrow stands (the start wizard turns the arrow about it).
		/// </summary>
		public override ISceneNode GetVisualizationObject()
		{
			if (this.visualizationObject == null)
			{
				this.visualizationObject = SceneManager.CreateGroupNode();
				this.visualizationObject.Tag = this;
			}
			this.visualizationObject.TransformControl.SetTransform(this.transformation);
			return this.visualizationObject;
		}

		[NonSerialized]
		private ISceneNode visualizationObject;

		#endregion

		#region mutation

		/// <summary>
		/// The arrow stays in the plan: it turns about the z axis only.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.RotateX | Modifications.RotateY))
			{
				return false;
			}
			return base.IsMutableBy(modification);
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			NorthArrowProperties props = this.Props;
			if (props != null)
			{
				props.Position.x += translation.x;
				props.Position.y += translation.y;
			}
			base.Move(translation, createUndoEntry);
		}

		/// <summary>
		/// Turning about the z axis turns the direction of north with the arrow.
		/// </summary>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			NorthArrowProperties props = this.Props;
			if (props != null && axis != null && !Util.NearZero(axis.z))
			{
				double turn = axis.z > 0.0 ? angle : -angle;
				Vector3 position = new Vector3(props.Position.x, props.Position.y, center.z);
				position.Rotate(center, axis, angle);
				props.Position.x = position.x;
				props.Position.y = position.y;
				props.Rotation += turn;
			}
			base.Rotate(center, axis, angle, createUndoEntry);
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			this.UpdateTransformation();
			base.OnAppliedData(eventArgs);
		}

		/// <summary>
		/// The views draw the arrow as its dialog left it (its direction, place and size).
		/// </summary>
		public override void FinalizeUpdate(bool initializeResult)
		{
			if (this.Document != null)
			{
				this.Document.ViewManRemove(this);
				this.Document.ViewManInsert(this);
			}
			base.FinalizeUpdate(initializeResult);
		}

		#endregion

		public override object Clone()
		{
			BNorthArrow obj = new BNorthArrow(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BNorthArrow(this);
		}
	}
}
