using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Places a rectangular cross section material area centred at the picked point; width,
	/// height and angle come from the registered 2D properties of the cross section element.
	/// </summary>
	public class ToolEleCrossSec : ToolOnePoint, IToolCrossSection
	{
		/// <summary>
		/// Side length [m] taken while the properties give none.
		/// </summary>
		private const double DefaultSize = 0.1;

		public ToolEleCrossSec(Document doc, BFoil foil, string undoText)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable)
		{
			cursor = new CursorCrossSection(this, CursorStandard.CursorType.CrossWire);
		}

		private static Filled2DProperties Props2D
		{
			get
			{
				Filled2DProperties props = Application.BaseProps.FindBaseProperties(typeof(SuperCrossSecElement), 0, typeof(Filled2DProperties)) as Filled2DProperties;
				return props ?? new Filled2DProperties(typeof(SuperCrossSecElement), 0, Filled2DType.Poly);
			}
		}

		/// <summary>
		/// The rectangle of the cross section around the origin.
		/// </summary>
		public Poly2 GetCrossSectionPoly()
		{
			Filled2DProperties props = Props2D;
			double width = props.Width > 1e-6 ? props.Width : DefaultSize;
			double height = props.Height > 1e-6 ? props.Height : DefaultSize;
			Poly2 poly = new Poly2();
			poly.AddPoint(new Vector2(-width / 2, -height / 2));
			poly.AddPoint(new Vector2(width / 2, -height / 2));
			poly.AddPoint(new Vector2(width / 2, height / 2));
			poly.AddPoint(new Vector2(-width / 2, height / 2));
			poly.Closed = true;
			poly.Rotate(new Vector2(0, 0), props.Angle);
			return poly;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			SuperElementBaseProperties superProps = Application.BaseProps.FindBaseProperties(typeof(SuperCrossSecElement), 0, typeof(SuperElementBaseProperties)) as SuperElementBaseProperties;
			if (superProps == null)
				superProps = new SuperElementBaseProperties(typeof(SuperCrossSecElement), 0);
			Poly2 poly = GetCrossSectionPoly();
			poly.Translate(lastTransferPoint.x, lastTransferPoint.y);
			SuperCrossSecElement element = new SuperCrossSecElement(document, true, new Poly3(poly), Props2D, superProps);
			PsiDetailElement detail = PsiDetailElement.Find(foil);
			element.ParentObj = detail;
			document.Insert(element, foil, undoText);
			if (detail != null)
				detail.AddReferenceToSuperelement(element);
			return result;
		}
	}
}
