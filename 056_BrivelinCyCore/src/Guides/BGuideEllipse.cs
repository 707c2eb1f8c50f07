/*
 * Keeps a round guide as an ellipse together with its own copy of the guide properties and puts it
 * into the 2D views as a polyline drawn with the guide's line. Insert2DRep draws it only while the
 * common setting ShowGuides is on, and only in view managers whose view-specific preference
 * matches the guide's. It allows only moving, deleting and copying, and a move shifts the stored
 * ellipse around its centre. GetObjectData writes the ellipse and the properties under keys that
 * the serialization constructor reads back.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Guides
{
	/// <summary>
	/// A round guide: a circle or an ellipse (world coordinates) drawn in the 2D views with the
	/// guide line and snapped to, shown only while the common setting ShowGuides is on. A circle is
	/// an ellipse with equal radii.
	/// </summary>
	[Serializable]
	public class BGuideEllipse : BaseObject
	{
		private Ellipse3 ellipse;
		private GuideProperties props;

		public BGuideEllipse(Document doc, bool isViewSpecific, GuideProperties props, Ellipse3 ellipse)
			: base(doc)
		{
			this.objectViewSpecific = isViewSpecific;
			// The guide takes a copy, so later edits to the caller's properties leave it
			// unchanged; with null it gets the defaults, a DodgerBlue line.
			this.props = props != null ? new GuideProperties(props) : new GuideProperties();
			// This registers the copy in objectProps, so the base object works with the same
			// instance this guide draws with.
			this.objectProps.Add(this.props);
			this.ellipse = new Ellipse3(ellipse);
		}

		public BGuideEllipse(BGuideEllipse source)
			: base(source)
		{
			this.props = new GuideProperties(source.props);
			// The list is cleared first, so this object's own copy ends up as its only entry.
			this.objectProps.Clear();
			this.objectProps.Add(this.props);
			this.ellipse = new Ellipse3(source.ellipse);
		}

		protected BGuideEllipse(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// These keys must match the names written in GetObjectData.
			this.ellipse = (Ellipse3)info.GetValue("Ellipse", typeof(Ellipse3));
			this.props = (GuideProperties)info.GetValue("Props", typeof(GuideProperties));
		}

		public Ellipse3 Ellipse
		{
			get { return this.ellipse; }
		}

		public GuideProperties Props
		{
			get { return this.props; }
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if (viewMan == null || !Application.Settings.Common.ShowGuides)
			{
				return;
			}
			// A view-specific guide appears only where the view manager prefers view-specific
			// objects, and a general guide only where it does not.
			if (this.IsViewSpecific != viewMan.PrefersViewSpecific)
			{
				return;
			}
			V2DObjectBehaviorFlags flags = V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable;
			// The ellipse is approximated by Discretize(72, true) and drawn with the guide's line
			// and no fill; the flags make it visible, selectable and snappable.
			viewMan.InsertPoly3(this, this.ellipse.Discretize(72, true), this.props.LineProps, HatchFillProperties.Empty, flags);
		}

		public override bool IsMutableBy(Modifications modification)
		{
			// Any bit outside Move, Delete and Copy gives false; for example, Move|Copy masks to 0
			// and gives true, and so does no modification at all.
			return (modification & ~(Modifications.Move | Modifications.Delete | Modifications.Copy)) == 0;
		}

		public override Vector3 GetMutationOrigin(Modifications modification)
		{
			return new Vector3(this.ellipse.Center);
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			// The stored ellipse is shifted first, then the base handles the same translation and
			// undo flag.
			this.ellipse.Translate(translation);
			base.Move(translation, createUndoEntry);
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			return ResourceHelper.GetString("Guide");
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Ellipse", this.ellipse);
			info.AddValue("Props", this.props);
		}
	}
}
