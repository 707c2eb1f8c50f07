using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Sections
{
	/// <summary>
	/// A section in the plan: the section line from <see cref="P1"/> to <see cref="P2"/>, looking to
	/// its left side. It is drawn in the plan views as its line with two ticks showing the looking
	/// direction; its <see cref="SectionData"/> is the box a section view (<see cref="ViewManSection"/>)
	/// shows.
	/// </summary>
	[Serializable]
	public class BSection : BaseObject
	{
		private Vector3 p1;
		private Vector3 p2;
		private SectionProperties props;

		public BSection(Document doc, Vector3 p1, Vector3 p2, SectionProperties props)
			: base(doc)
		{
			this.p1 = new Vector3(p1);
			this.p2 = new Vector3(p2);
			this.props = props != null ? new SectionProperties(props) : new SectionProperties(typeof(BSection), 0);
			this.objectProps.Add(this.props);
		}

		public BSection(BSection source)
			: base(source)
		{
			this.p1 = new Vector3(source.p1);
			this.p2 = new Vector3(source.p2);
			this.props = new SectionProperties(source.props);
			this.objectProps.Clear();
			this.objectProps.Add(this.props);
		}

		protected BSection(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.p1 = (Vector3)info.GetValue("P1", typeof(Vector3));
			this.p2 = (Vector3)info.GetValue("P2", typeof(Vector3));
			this.props = (SectionProperties)info.GetValue("Props", typeof(SectionProperties));
		}

		public Vector3 P1
		{
			get { return this.p1; }
		}

		public Vector3 P2
		{
			get { return this.p2; }
		}

		public SectionProperties Props
		{
			get { return this.props; }
		}

		/// <summary>
		/// The box the section shows: along the section line, from the top of the section down to
		/// its bottom level.
		/// </summary>
		public SectionData SectionData
		{
			get
			{
				double top = this.props.BottomLevel + this.props.Height;
				Vector3 corner = new Vector3(this.p1.x, this.p1.y, top);
				Vector3 width = new Vector3(this.p2.x - this.p1.x, this.p2.y - this.p1.y, 0.0);
				Vector3 height = new Vector3(0.0, 0.0, -this.props.Height);
				return new SectionData(new SectionBox(corner, width, height));
			}
		}

		/// <summary>
		/// The open view of the document that shows this section (a section view of the same
		/// section line); null when there is none.
		/// </summary>
		public IView FindSectionView()
		{
			if (this.Document == null || this.Document.Views == null)
			{
				return null;
			}
			Line3 line = this.SectionData.TotalSectionLine;
			foreach (IView view in this.Document.Views)
			{
				ViewManSection viewMan = view != null && view.ViewMap != null ? view.ViewMap.ViewMan as ViewManSection : null;
				if (viewMan != null && viewMan.SectionData != null && viewMan.SectionData.TotalSectionLine != null
					&& viewMan.SectionData.TotalSectionLine.NearEqual(line))
				{
					return view;
				}
			}
			return null;
		}

		/// <summary>
		/// The section line with a tick at each end pointing in the looking direction.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if (!(viewMan is ViewManTopView))
			{
				return;
			}
			LineProperties lineProps = this.props.LineProps;
			V2DObjectBehaviorFlags flags = V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable;
			viewMan.InsertLineSegment(this, this.p1, this.p2, lineProps, flags);

			Vector3 along = this.p2 - this.p1;
			along.z = 0.0;
			double length = along.Length;
			if (Util.NearZero(length))
			{
				return;
			}
			// looking to the left of the line
			Vector3 left = new Vector3(-along.y / length, along.x / length, 0.0);
			double tick = Math.Min(length / 10.0, 0.5);
			viewMan.InsertLineSegment(this, this.p1, this.p1 + left * tick, lineProps, flags);
			viewMan.InsertLineSegment(this, this.p2, this.p2 + left * tick, lineProps, flags);
		}

		public override bool IsMutableBy(Modifications modification)
		{
			return (modification & ~(Modifications.Move | Modifications.Delete)) == 0;
		}

		public override Vector3 GetMutationOrigin(Modifications modification)
		{
			return new Vector3(this.p1);
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			this.p1 = this.p1 + translation;
			this.p2 = this.p2 + translation;
			base.Move(translation, createUndoEntry);
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			return ResourceHelper.GetString("Section");
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("P1", this.p1);
			info.AddValue("P2", this.p2);
			info.AddValue("Props", this.props);
		}
	}
}
