/*
 * A guide that also keeps the plane it was drawn in. The plane is carried along through Move,
 * Rotate and Transform: each override lets the base move the two points first, then rebuilds the
 * plane through the new P1. A null plane stays null.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Guides
{
	/// <summary>
	/// A guide in space: a guide line through two points together with the plane it was drawn in
	/// (<see cref="ReferencePlane"/>), which tools use to construct in that plane.
	/// </summary>
	[Serializable]
	public class BGuide3D : BGuide
	{
		private Plane referencePlane;

		public BGuide3D(Document doc, GuideLineExtensionType extensionType, GuideProperties props,
			Vector3 p1, Vector3 p2, Plane referencePlane)
			: base(doc, false, GuideType.Straight, extensionType, GuideLineType.LinePen, props, p1, p2)
		{
			this.referencePlane = referencePlane;
		}

		public BGuide3D(BGuide3D source)
			: base(source)
		{
			this.referencePlane = source.referencePlane;
		}

		protected BGuide3D(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.referencePlane = (Plane)info.GetValue("ReferencePlane", typeof(Plane));
		}

		/// <summary>
		/// The plane the guide was drawn in.
		/// </summary>
		public Plane ReferencePlane
		{
			get { return this.referencePlane; }
			set { this.referencePlane = value; }
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move(translation, createUndoEntry);
			if (this.referencePlane != null)
			{
				// A move leaves the direction unchanged, so the old normal is kept and only the
				// point moves to the shifted P1.
				this.referencePlane = new Plane(new Vector3(this.referencePlane.Normal), new Vector3(this.P1));
			}
		}

		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			if (this.referencePlane != null)
			{
				// Only the axis rotation, with no shift by center, is applied to the normal,
				// because it is a direction and not a point.
				Matrix4 rotation = new Matrix4();
				rotation.InitAxisRotated(axis, angle);
				Vector3 normal = new Vector3(this.referencePlane.Normal);
				normal.Transform(rotation);
				normal.Normalize();
				this.referencePlane = new Plane(normal, new Vector3(this.P1));
			}
		}

		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			// The tip is taken before the base changes P1. For P1 at (0,0,0) and normal (0,0,1),
			// the tip is (0,0,1); scaling z by 2 moves it to (0,0,2), giving the normalized normal
			// (0,0,1).
			Vector3 tip = this.referencePlane != null ? this.P1 + this.referencePlane.Normal : null;
			base.Transform(matrix, createUndoEntry);
			if (tip != null)
			{
				tip.Transform(matrix);
				Vector3 normal = tip - this.P1;
				normal.Normalize();
				this.referencePlane = new Plane(normal, new Vector3(this.P1));
			}
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			return ResourceHelper.GetString("Guide3D");
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("ReferencePlane", this.referencePlane);
		}
	}
}
