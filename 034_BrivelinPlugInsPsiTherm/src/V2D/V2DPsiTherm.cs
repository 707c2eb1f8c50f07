using System;
using System.Drawing;
using System.Runtime.Serialization;
using DraraLio.Fem2DHeat;
using DraraLio.Fem2DHeat.Plot;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;

namespace Brivelin.PlugIns.PsiTherm.V2D
{
	/// <summary>
	/// The 2D view of a result plot of the thermal bridge calculation (temperatures or heat flow):
	/// the outlines of the finite elements, their fill in the colour of their value and the
	/// isolines, as <see cref="V2DPsiThermProperties"/> asks. It selects, snaps and transforms as
	/// the rectangle around the plot; the plot is drawn into that rectangle as it is moved.
	/// </summary>
	[Serializable]
	public class V2DPsiTherm : V2DPolygon, IV2DPsiThermElement
	{
		private readonly PlotElementList plot;
		private readonly V2DPsiThermProperties props;
		/// <summary>Corners of the plot's rectangle before any transformation (scaled).</summary>
		private readonly Vector2 origin;
		private readonly Vector2 sizeXY;

		public V2DPsiTherm(PlotElementList plot, V2DPsiThermProperties props, V2DObjectBehaviorFlags behaviorFlags)
			: base(PlotRectangle(plot, props), new FillProperties(), new LineProperties(), behaviorFlags)
		{
			this.plot = plot;
			this.props = props ?? new V2DPsiThermProperties();
			double scale = this.props.elementScale;
			this.origin = new Vector2(plot.minX * scale, plot.minY * scale);
			this.sizeXY = new Vector2(Math.Max(plot.sizeX * scale, 1e-9), Math.Max(plot.sizeY * scale, 1e-9));
			this.fillProperties.FillStyle = FillStyle.Empty;
		}

		public V2DPsiTherm(V2DPsiTherm source)
			: base(source)
		{
			this.plot = source.plot;
			this.props = source.props;
			this.origin = new Vector2(source.origin);
			this.sizeXY = new Vector2(source.sizeXY);
		}

		protected V2DPsiTherm(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.plot = (PlotElementList)info.GetValue("plot", typeof(PlotElementList));
			this.props = (V2DPsiThermProperties)info.GetValue("props", typeof(V2DPsiThermProperties));
			this.origin = (Vector2)info.GetValue("origin", typeof(Vector2));
			this.sizeXY = (Vector2)info.GetValue("sizeXY", typeof(Vector2));
			if (this.plot != null)
			{
				this.plot.ElementsSetParent();
			}
		}

		/// <summary>
		/// The rectangle around the plot, in the plot's coordinates times the element scale.
		/// </summary>
		private static Poly2Ex PlotRectangle(PlotElementList plot, V2DPsiThermProperties props)
		{
			if (plot == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException("plot");
			}
			double scale = props != null ? props.elementScale : 1.0;
			double x0 = plot.minX * scale;
			double y0 = plot.minY * scale;
			double x1 = (plot.minX + plot.sizeX) * scale;
			double y1 = (plot.minY + plot.sizeY) * scale;
			Vector2List points = new Vector2List();
			points.Add(new Vector2(x0, y0));
			points.Add(new Vector2(x1, y0));
			points.Add(new Vector2(x1, y1));
			points.Add(new Vector2(x0, y1));
			return new Poly2Ex(new Poly2(points, true));
		}

		/// <summary>
		/// The plot drawn by this object.
		/// </summary>
		public PlotElementList Plot
		{
			get { return this.plot; }
		}

		public override object Clone()
		{
			return new V2DPsiTherm(this);
		}

		/// <summary>
		/// Where a point of the plot lies now: the point is placed in the plot's rectangle as it was
		/// made and carried along with the rectangle's corners.
		/// </summary>
		private Vector2 PlotToViewManC(float x, float y)
		{
			Vector2List corners = this.poly.Contours[0].Points;
			double scale = this.props.elementScale;
			double u = (x * scale - this.origin.x) / this.sizeXY.x;
			double v = (y * scale - this.origin.y) / this.sizeXY.y;
			Vector2 p0 = corners[0];
			Vector2 p1 = corners[1];
			Vector2 p3 = corners[3];
			return new Vector2(p0.x + u * (p1.x - p0.x) + v * (p3.x - p0.x),
				p0.y + u * (p1.y - p0.y) + v * (p3.y - p0.y));
		}

		private Point ToDC(ViewMap2D viewMap, HeatNode node)
		{
			return viewMap.ViewManCtoDC(PlotToViewManC(node.coords[0], node.coords[1]));
		}

		protected override void Draw(ViewMap2D viewMap, Graphics graphics)
		{
			if (this.plot == null || this.poly == null || this.poly.Contours.Count < 1)
			{
				return;
			}
			int alpha = (int)Math.Max(0, Math.Min(255, 255 * this.props.fillColorTrans));

			if (this.props.drawFillColor)
			{
				foreach (PlotElementBase element in this.plot.EleList)
				{
					if (element.nodes.Count < 3)
					{
						continue;
					}
					Point[] points = new Point[element.nodes.Count];
					float temperature = 0f;
					for (int i = 0; i < element.nodes.Count; i++)
					{
						points[i] = ToDC(viewMap, element.nodes[i]);
						temperature += element.nodes[i].temperature;
					}
					Color color = this.plot.CalcColor(temperature / element.nodes.Count);
					using (Brush brush = new SolidBrush(Color.FromArgb(alpha, color)))
					{
						graphics.FillPolygon(brush, points);
					}
				}
			}

			if (this.props.drawFEMElements)
			{
				using (Pen pen = new Pen(Color.Black, 1f))
				{
					foreach (PlotElementBase element in this.plot.EleList)
					{
						if (element.nodes.Count < 2)
						{
							continue;
						}
						Point[] points = new Point[element.nodes.Count];
						for (int i = 0; i < element.nodes.Count; i++)
						{
							points[i] = ToDC(viewMap, element.nodes[i]);
						}
						graphics.DrawPolygon(pen, points);
					}
				}
			}

			if (this.props.drawIsotherms)
			{
				DrawIsolines(viewMap, graphics, this.plot.IsoThermList);
				DrawIsolines(viewMap, graphics, this.plot.IsoThermListFix);
			}
		}

		/// <summary>
		/// Draws each isoline in the colour of its value.
		/// </summary>
		private void DrawIsolines(ViewMap2D viewMap, Graphics graphics, PlotList<PlotIsoThermPoly> isolines)
		{
			if (isolines == null)
			{
				return;
			}
			foreach (PlotIsoThermPoly isoline in isolines)
			{
				if (isoline.nodes.Count < 2)
				{
					continue;
				}
				Point[] points = new Point[isoline.nodes.Count];
				for (int i = 0; i < isoline.nodes.Count; i++)
				{
					points[i] = ToDC(viewMap, isoline.nodes[i]);
				}
				using (Pen pen = new Pen(this.plot.CalcColor(isoline.nodes[0].temperature), 1f))
				{
					graphics.DrawLines(pen, points);
				}
			}
		}

		/// <summary>
		/// Snaps to the nearest node of the plot within the snapping radius (a temperature is read
		/// at a node); without one, to the corners of the plot's rectangle.
		/// </summary>
		public override bool SnapToPoint(ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance)
		{
			Vector2 found = null;
			double nearest = distance;
			if (this.plot != null)
			{
				foreach (PlotElementBase element in this.plot.EleList)
				{
					foreach (HeatNode node in element.nodes)
					{
						Vector2 v = PlotToViewManC(node.coords[0], node.coords[1]);
						double d = point.GetDistanceTo(v);
						if (d <= nearest)
						{
							nearest = d;
							found = v;
						}
					}
				}
			}
			if (found == null)
			{
				return base.SnapToPoint(viewMap, point, snapPoint, distance);
			}
			if (snapPoint != null)
			{
				snapPoint.CopyValuesFrom(found);
			}
			return true;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("plot", this.plot);
			info.AddValue("props", this.props);
			info.AddValue("origin", this.origin);
			info.AddValue("sizeXY", this.sizeXY);
		}
	}
}
