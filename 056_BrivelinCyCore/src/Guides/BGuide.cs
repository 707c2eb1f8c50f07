/*
 * A guide line kept as two world points with its kind, extension type, line type and drawing
 * properties. The constructors copy the points and the properties and register the properties in
 * the object's property list. Insert2DRep draws the guide as an endless line or a segment,
 * depending on Endless. Move, Rotate and Transform change both points before handing the same call
 * on to the base object, and GetObjectData writes under the keys the serialization constructor
 * reads.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Guides
{
	/// <summary>
	/// A guide: a construction line through two points (world coordinates) that is drawn in the
	/// 2D views and snapped to, endless when its extension type says so. Guides are shown only
	/// while the common setting ShowGuides is on.
	/// </summary>
	[Serializable]
	public class BGuide : BaseObject
	{
		private Vector3 p1;
		private Vector3 p2;
		private GuideType type;
		private GuideLineExtensionType extensionType;
		private GuideLineType lineType;
		private GuideProperties props;

		public BGuide(Document doc, bool isViewSpecific, GuideType type, GuideLineExtensionType extensionType,
			GuideLineType lineType, GuideProperties props, Vector3 p1, Vector3 p2)
			: base(doc)
		{
			this.objectViewSpecific = isViewSpecific;
			this.type = type;
			this.extensionType = extensionType;
			this.lineType = lineType;
			// A null props gives default properties; otherwise a copy is kept, so later changes to
			// the caller's props do not reach the guide.
			this.props = props != null ? new GuideProperties(props) : new GuideProperties();
			this.objectProps.Add(this.props);
			this.p1 = new Vector3(p1);
			this.p2 = new Vector3(p2);
		}

		public BGuide(BGuide source)
			: base(source)
		{
			this.type = source.type;
			this.extensionType = source.extensionType;
			this.lineType = source.lineType;
			this.props = new GuideProperties(source.props);
			// Cleared first so that the list ends up holding just this guide's own copy of the
			// properties.
			this.objectProps.Clear();
			this.objectProps.Add(this.props);
			this.p1 = new Vector3(source.p1);
			this.p2 = new Vector3(source.p2);
		}

		protected BGuide(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.p1 = (Vector3)info.GetValue("P1", typeof(Vector3));
			this.p2 = (Vector3)info.GetValue("P2", typeof(Vector3));
			this.type = (GuideType)info.GetValue("Type", typeof(GuideType));
			this.extensionType = (GuideLineExtensionType)info.GetValue("ExtensionType", typeof(GuideLineExtensionType));
			this.lineType = (GuideLineType)info.GetValue("LineType", typeof(GuideLineType));
			this.props = (GuideProperties)info.GetValue("Props", typeof(GuideProperties));
		}

		#region properties

		public Vector3 P1
		{
			get { return this.p1; }
			// The setter keeps a copy of the given vector, while the getter hands out the stored
			// vector itself.
			set { this.p1 = new Vector3(value); }
		}

		public Vector3 P2
		{
			get { return this.p2; }
			set { this.p2 = new Vector3(value); }
		}

		public GuideType Type
		{
			get { return this.type; }
		}

		public GuideLineExtensionType ExtensionType
		{
			get { return this.extensionType; }
			set { this.extensionType = value; }
		}

		public GuideLineType LineType
		{
			get { return this.lineType; }
		}

		public GuideProperties Props
		{
			get { return this.props; }
		}

		/// <summary>
		/// True when the guide reaches endlessly beyond its points.
		/// </summary>
		public bool Endless
		{
			// Any extension type other than SraightLineTwoPoint counts as endless.
			get { return this.extensionType != GuideLineExtensionType.SraightLineTwoPoint; }
		}

		#endregion

		#region representation

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// Nothing is drawn for a null view manager or while ShowGuides is off.
			if (viewMan == null || !Application.Settings.Common.ShowGuides)
			{
				return;
			}
			// A view-specific guide is drawn only in a view manager that prefers view-specific
			// objects, and a general guide only in one that does not.
			if (this.IsViewSpecific != viewMan.PrefersViewSpecific)
			{
				return;
			}
			LineProperties lineProps = this.props.LineProps;
			V2DObjectBehaviorFlags flags = V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable;
			// An endless guide is added with the Infinite flag as a line through p1 and p2;
			// otherwise it is the segment between them.
			if (this.Endless)
			{
				viewMan.InsertInfiniteLine(this, this.p1, this.p2, lineProps, flags | V2DObjectBehaviorFlags.Infinite);
			}
			else
			{
				viewMan.InsertLineSegment(this, this.p1, this.p2, lineProps, flags);
			}
		}

		#endregion

		#region modification

		public override bool IsMutableBy(Modifications modification)
		{
			// True only when every flag set in modification is one of Move, Rotate,
			// RotateInViewPlane, Transform, Delete or Copy; Move|Copy gives true, and any other
			// flag gives false.
			return (modification & ~(Modifications.Move | Modifications.Rotate | Modifications.RotateInViewPlane |
				Modifications.Transform | Modifications.Delete | Modifications.Copy)) == 0;
		}

		public override Vector3 GetMutationOrigin(Modifications modification)
		{
			// A copy of p1, so the caller cannot shift the guide through the returned vector.
			return new Vector3(this.p1);
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			this.p1 = this.p1 + translation;
			this.p2 = this.p2 + translation;
			base.Move(translation, createUndoEntry);
		}

		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			// The axis rotation is wrapped between a shift by the inverse of center and a shift
			// back by center, so the points turn about center.
			Matrix4 rotation = new Matrix4();
			rotation.InitAxisRotated(axis, angle);
			rotation.PreTranslate(center.Inverted());
			rotation.PostTranslate(center);
			this.p1.Transform(rotation);
			this.p2.Transform(rotation);
			base.Rotate(center, axis, angle, createUndoEntry);
		}

		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			this.p1.Transform(matrix);
			this.p2.Transform(matrix);
			base.Transform(matrix, createUndoEntry);
		}

		#endregion

		public override string GetTypeName(TypeNameCase nameCase)
		{
			return ResourceHelper.GetString("Guide");
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("P1", this.p1);
			info.AddValue("P2", this.p2);
			info.AddValue("Type", this.type);
			info.AddValue("ExtensionType", this.extensionType);
			info.AddValue("LineType", this.lineType);
			info.AddValue("Props", this.props);
		}
	}
}
