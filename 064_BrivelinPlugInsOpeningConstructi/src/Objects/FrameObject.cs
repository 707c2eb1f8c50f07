/*
 * Draws a construction's frame as two unfilled black contours: the outer one from the frame's
 * shape and an inner one the frame creates on each draw. The frame drawn is the copy in the
 * object's properties; FrameReference is the construction's own frame, which receives edited
 * values on apply. There is no tool constructor here, so a frame object is built from an existing
 * frame.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.CyCore;
using Torvolio.CyCore.V2D;

using Torvolio.CyGUI.Drawing;

using Torvolio.CyMath.Geo2D;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	/// <summary>
	///		The frame of a construction in its view: draws the frame's outer and inner contour; its bars
	///		are drawn by their own <see cref="ElementObject"/>s.
	/// </summary>
	[Serializable]
	public class FrameObject : ConstructionPartObject<Frame, FrameProperties>
	{
		static readonly LineProperties lineFrame = new LineProperties(LineStyle.Solid, 0.02f, Color.Black);

		public FrameObject(Torvolio.CyCore.Document document, Frame frame)
			: base(document, BViewConstruction.frameDrawingPriority, frame, new FrameProperties(frame))
		{
		}

		public FrameObject(FrameObject source) : base(source)
		{
		}

		protected FrameObject(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			Frame theFrame = this.Frame;
			// A missing frame copy, or a null or empty shape, draws nothing, not even the inner
			// contour.
			if (theFrame == null || theFrame.Shape == null || theFrame.Shape.IsEmpty)
				return;
			InsertContour(viewMan, theFrame.Shape.Contour, lineFrame);
			Poly2 inner = theFrame.CreateInnerContour();
			// The inner contour is drawn only with at least three points; otherwise only the outer
			// one is shown.
			if (inner != null && inner.PointCount > 2)
				InsertContour(viewMan, inner, lineFrame);
		}

		/// <summary>
		/// The construction's own frame; null after deserialization until set, and while it is null
		/// applied edits go nowhere.
		/// </summary>
		public Frame FrameReference { get => this.reference; set => this.reference = value; }

		public Frame Frame => this.Part;
	}
}
