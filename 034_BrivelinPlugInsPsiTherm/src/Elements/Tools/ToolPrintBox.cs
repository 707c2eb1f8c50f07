/*
 * Draws print areas as axis-aligned rectangles. Once the base rectangle tool reports Done, the
 * first and last points are ordered into left, right, bottom and top. A print box element is then
 * inserted, and GoOn keeps the tool open for the next box.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Draws the print area of a detail as a rectangle from two corners.
	/// </summary>
	public class ToolPrintBox : ToolRectangle
	{
		public ToolPrintBox(Document doc, BFoil foil, string undoText, int numberOfPoints, RectType rectType)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable, numberOfPoints, rectType)
		{
			CreateDefaultCursor(false);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			if (result != Result.Done || points.Count < 2)
				return result;
			Vector3 p1 = points[0];
			Vector3 p2 = points[points.Count - 1];
			// Sorting makes any pair of opposite corners work: picks (2,5) and (1,3) give left 1,
			// right 2, bottom 3 and top 5.
			double left = Math.Min(p1.x, p2.x);
			double right = Math.Max(p1.x, p2.x);
			double bottom = Math.Min(p1.y, p2.y);
			double top = Math.Max(p1.y, p2.y);
			// The points are cleared before the size check, so a rejected pick also starts a fresh
			// rectangle.
			points.Clear();
			// A width or height under 1e-6 inserts nothing.
			if (right - left < 1e-6 || top - bottom < 1e-6)
				return Result.GoOn;
			Filled2DProperties props = Application.BaseProps.FindBaseProperties(typeof(PsiPrintBoxElement), 0, typeof(Filled2DProperties)) as Filled2DProperties;
			if (props == null)
				props = new Filled2DProperties(typeof(PsiPrintBoxElement), 0, Filled2DType.Poly);
			// The corners are passed as top-left, bottom-left, bottom-right, top-right, at z = 0.
			PsiPrintBoxElement printBox = new PsiPrintBoxElement(document, true, new Vector3(left, top, 0.0), new Vector3(left, bottom, 0.0),
				new Vector3(right, bottom, 0.0), new Vector3(right, top, 0.0), props);
			document.Insert(printBox, foil, undoText);
			return Result.GoOn;
		}
	}
}
