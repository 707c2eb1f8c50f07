/*
 * Keeps a polygon measure as a text. Finish and OnKeyDown copy the polygon before the base call;
 * an emptied polygon afterwards shows the base ended the measure. If the start view is a 2D view
 * map, InsertResultText writes the copy's plan length, plus the area when it is closed, as a text
 * object.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore.Text;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Measuring
{
	/// <summary>
	/// Measures along a polygon like <see cref="MeasuringToolPolygon"/> and keeps the result in the
	/// drawing: the length of the polygon (and its area when it ends at its first point) is written
	/// as a text (<see cref="BText"/>) at its middle, with an undo entry.
	/// </summary>
	public class MeasuringToolPolygonText : MeasuringToolPolygon
	{
		public MeasuringToolPolygonText(Document doc, BFoil foil)
			: base(doc, foil)
		{
		}

		public override Result Finish(bool aborted)
		{
			// Copied before base.Finish, which the later empty-polygon test shows has cleared the
			// points.
			Poly3 measured = !aborted && this.Poly.PointCount >= 2 ? new Poly3(this.Poly) : null;
			IViewMap viewMap = this.startViewMap;
			Result result = base.Finish(aborted);
			if (measured != null && this.Poly.PointCount == 0 && viewMap is ViewMap2D)
			{
				this.InsertResultText(measured, viewMap);
			}
			return result;
		}

		public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			Poly3 measured = this.Poly.PointCount >= 2 ? new Poly3(this.Poly) : null;
			IViewMap startView = this.startViewMap;
			Result result = base.OnKeyDown(sender, e, viewMap);
			if (measured != null && e.KeyCode == Keys.Enter && this.Poly.PointCount == 0 && startView is ViewMap2D)
			{
				this.InsertResultText(measured, startView);
			}
			return result;
		}

		private void InsertResultText(Poly3 poly, IViewMap viewMap)
		{
			int n = poly.PointCount;
			// A closed polygon repeats its first point at the end, so a triangle A, B, C, A needs
			// four points.
			bool closed = n >= 4 && poly.Points[0].Equals(poly.Points[n - 1]);
			double length = 0.0;
			double area = 0.0;
			for (int i = 0; i < n - 1; i++)
			{
				Vector3 a = poly.Points[i];
				Vector3 b = poly.Points[i + 1];
				length += Math.Sqrt((b.x - a.x) * (b.x - a.x) + (b.y - a.y) * (b.y - a.y));
				// Shoelace sum. For the square (0,0),(1,0),(1,1),(0,1),(0,0) it adds 0+1+1+0 = 2,
				// giving area 1.
				area += a.x * b.y - b.x * a.y;
			}
			area = Math.Abs(area) / 2.0;

			Unit lengthUnit = Application.Settings.Unit.Units[1];
			string text = lengthUnit != null ? lengthUnit.FormatValue(length, true) : length.ToString("F2");
			Vector3 position;
			if (closed)
			{
				string token = lengthUnit != null && lengthUnit.PresentationDescription != null ?
					lengthUnit.PresentationDescription.Token : string.Empty;
				// Squared below because area has two length dimensions.
				double factor = lengthUnit != null ? lengthUnit.GetPresentationValue(1.0) : 1.0;
				text += "\n" + (area * factor * factor).ToString("F2") + " " + token + "\u00B2";
				position = new Vector3();
				for (int i = 0; i < n - 1; i++)
				{
					// The last point repeats the first, so averaging the first n-1 points weighs
					// each corner once.
					position = position + poly.Points[i];
				}
				position = position / (n - 1);
			}
			else
			{
				// The middle segment. For n = 5 it is segment 2, so the text sits halfway between
				// points 2 and 3.
				int segment = (n - 1) / 2;
				position = poly.Points[segment].MidPoint(poly.Points[segment + 1]);
			}

			TextProperties props = Application.BaseProps.FindBaseProperties(typeof(BText), 0) as TextProperties;
			props = props != null ? new TextProperties(props) : new TextProperties(typeof(BText), 0);
			props.Text = text;
			bool viewSpecific = viewMap.ViewMan != null && viewMap.ViewMan.PrefersViewSpecific;
			BText textObject = new BText(this.document, viewMap.View, viewSpecific, position, props);
			// A view-specific text belongs to the start view; otherwise it goes onto the tool's
			// foil.
			if (viewSpecific)
			{
				this.document.InsertExclusively(textObject, viewMap, this.undoText);
			}
			else
			{
				this.document.Insert(textObject, this.foil, this.undoText);
			}
		}
	}
}
