using System;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.CyCore;
using Torvolio.CyCore.V2D;

using Torvolio.CyGUI.Base;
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

		/// <summary>
		///		A new element placed by the element tool: the properties are cloned, so the tool's own
		///		properties stay apart from the placed element.
		/// </summary>
		internal ElementObject(Torvolio.CyCore.Document document, ElementProperties objectProp)
			: base(document, BViewConstruction.frameDrawingPriority, null, (ElementProperties)((CyDialogData)objectProp).Clone())
		{
		}

		public ElementObject(ElementObject source) : base(source)
		{
		}

		protected ElementObject(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		protected override string TypeNameKey
		{
			get { return "strElementObject"; }
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			ElementBase theElement = this.Element;
			if (theElement == null || !theElement.IsComputed)
				return;
			Poly2 outline = theElement.CreateOutlinePoly2(0.0);
			if (outline == null || outline.PointCount < 3)
				return;
			viewMan.InsertPoly2(this, outline, lineElement, FillProperties.Default,
				V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable);
		}

		public override object CloneUndo()
		{
			return new ElementObject(this);
		}

		public ElementBase ElementReference
		{
			get { return this.reference; }
			set { this.reference = value; }
		}

		public ElementBase Element
		{
			get { return this.Part; }
		}
	}
}
