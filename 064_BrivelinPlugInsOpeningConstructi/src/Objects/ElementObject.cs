/*
 * Draws one bar of a construction as an unfilled black outline, at the frame's drawing priority
 * rather than the casements'. The bar drawn is the copy in the object's properties;
 * ElementReference points at the construction's own element, into which edited values are copied
 * on apply. Objects built from tool properties start with no reference.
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
	///		An element (a bar: mullion, transom, or a bar of a casement) of a construction in its view:
	///		draws the element's outline.
	/// </summary>
	[Serializable]
	public class ElementObject : ConstructionPartObject<ElementBase, ElementProperties>
	{
		static readonly LineProperties lineElement = new LineProperties(LineStyle.Solid, 0.02f, Color.Black);

		public ElementObject(Torvolio.CyCore.Document document, ElementBase element)
			: base(document, BViewConstruction.frameDrawingPriority, element, new ElementProperties(element))
		{
		}

		internal ElementObject(Torvolio.CyCore.Document document, ElementProperties toolProps)
			: base(document, BViewConstruction.frameDrawingPriority, toolProps)
		{
		}

		public ElementObject(ElementObject source) : base(source)
		{
		}

		protected ElementObject(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			ElementBase theElement = this.Element;
			// An element that is not computed is skipped, as is an outline with fewer than three
			// points, which would not enclose an area.
			if (theElement == null || !theElement.IsComputed)
				return;
			Poly2 outline = theElement.CreateOutlinePoly2(0.0);
			if (outline == null || outline.PointCount < 3)
				return;
			InsertContour(viewMan, outline, lineElement);
		}

		/// <summary>
		/// Null after deserialization or tool placement until set; while it is null, applied edits
		/// are not copied anywhere.
		/// </summary>
		public ElementBase ElementReference { get => this.reference; set => this.reference = value; }

		public ElementBase Element => this.Part;
	}
}
