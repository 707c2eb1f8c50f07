/*
 * Draws a shape made of one or more contours in two passes over the inherited poly: a fill, then
 * an outline. The fill collects every contour with at least three points into one GraphicsPath, so
 * the brush is fitted once to their common device bounds and a single FillPath covers them all.
 * The outline pass converts each contour again and draws it as a polyline with a pen scaled by the
 * view map. Construction, copying and serialization go straight to V2DPolygon, and Clone keeps the
 * V2DArc type.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;
using System.Collections.Generic;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// Adds no fields of its own, so the serialization and copy constructors only forward to the
	/// base.
	/// </summary>
	[Serializable()]
	public class V2DArc : V2DPolygon
	{
		#region Constructors
		/// <summary>
		/// The overloads differ only in the polygon type and an optional priority, and all forward
		/// them unchanged.
		/// </summary>
		public V2DArc (Torvolio.CyMath.Geo2D.Poly2 poly, Torvolio.CyGUI.Drawing.FillProperties fillProperties, Torvolio.CyGUI.Drawing.LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags)
			: base (poly, fillProperties, lineProperties, behaviorFlags)
		{
		}

		public V2DArc (Torvolio.CyMath.Geo2D.Poly2Ex poly, Torvolio.CyGUI.Drawing.FillProperties fillProperties, Torvolio.CyGUI.Drawing.LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags)
			: base (poly, fillProperties, lineProperties, behaviorFlags)
		{
		}
		
		public V2DArc (Torvolio.CyMath.Geo2D.Poly2Ex poly, Torvolio.CyGUI.Drawing.FillProperties fillProperties, Torvolio.CyGUI.Drawing.LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags, int priority)
			: base (poly, fillProperties, lineProperties, behaviorFlags, priority)
		{
		}

		public V2DArc (V2DArc source)
			: base (source)
		{
		}
		

		protected V2DArc (SerializationInfo info, StreamingContext context)
			: base (info, context)
		{
			
		}
		#endregion Constructors
		
		#region Base_Methods
		//------------------------------------------------------------------------------------------------------------------
		// Base_Methods
		//------------------------------------------------------------------------------------------------------------------
		/// <summary>
		/// Clone object.
		/// </summary>
		public override object	Clone ()
		{
			// Creating a V2DArc rather than deferring to the base keeps the copy drawing through
			// this class's Draw.
			return new V2DArc (this);
		}
		#endregion Base_Methods
		
		#region Protected_Methods
		//------------------------------------------------------------------------------------------------------------------
		// Protected_Methods
		//------------------------------------------------------------------------------------------------------------------
		protected override void Draw	(ViewMap2D viewMap, Graphics graphics)
		{			
			// Any exception from brush, pen or drawing calls is logged with its stack trace and
			// not passed to the caller; whatever was painted before the failure stays on the
			// graphics.
			try
			{
				Brush	brush = null;

				// A custom fill style gets its brush from CreateCutomHatchBrush with the view map
				// and graphics, and the rectangle and reference point it returns are not used
				// here; any other style asks the fill properties for a brush.
				if (fillProperties.FillStyle == Torvolio.CyGUI.Drawing.FillStyle.CYFS_CUSTOM)
				{
					Rectangle textureRect;
					PointF referencePointDC;

					brush = CreateCutomHatchBrush(viewMap, graphics, out textureRect, out referencePointDC);
				}
				else brush = fillProperties.CreateBrush();

				// A null brush skips only the fill; the outline below is still drawn.
				if (brush != null)
				{
					using (brush)
					{
						Torvolio.CyMath.Geo2D.Poly2		polygon;
						Point[]							dcPoly;
						Torvolio.CyMath.Collections.IPoly2Enumerator enumerator = poly.Contours.GetEnumerator ();

						using (GraphicsPath graphicsPath = new GraphicsPath())
						{
						// Because all contours share one path and a GraphicsPath fills with the
						// alternate rule by default, a contour lying inside another shows as a
						// hole.
						List<Point> pointList = new List<Point>();
						while (enumerator.MoveNext ())
						{
							polygon = enumerator.Current;
							// Contours with fewer than three points enclose no area and are left
							// out of both the path and the bounds.
							if (polygon.PointCount > 2)
							{
								dcPoly = new Point [polygon.PointCount];

								for (int index = 0; index < polygon.PointCount; index ++) dcPoly [index] = viewMap.ViewManCtoDC (polygon.Points [index]);
								graphicsPath.AddPolygon (dcPoly);
								pointList.AddRange (dcPoly);
							}
						}

						// Brushes that support it are fitted to the device bounds of every filled
						// point, so one pattern spans all contours.
						if (fillProperties.IsTransformableBrush (brush))
						{
							Rectangle referenceRect = Torvolio.CyGUI.Drawing.DrawUtil.ComputeBounds (pointList.ToArray ());
							fillProperties.TransformBrush (brush, referenceRect);					
						}

						graphics.FillPath (brush, graphicsPath);
						}
					}
				}

				// draw rand
				Pen	linePen = null;
				// For this line style, the pen is made with a dummy horizontal V2DLine from (0,0)
				// to (10,0) passed as the third argument; every other style uses the two-argument
				// overload.
				if (lineProperties.LineStyle == Torvolio.CyGUI.Drawing.LineStyle.CYLS_AES_EISENBAHN)
				{
					V2DObject vDummy = new V2DLine (new Torvolio.CyMath.Geo2D.Line2 (0, 0, 10, 0), lineProperties, V2DObjectBehaviorFlags.None);
					linePen = viewMap.CreateScaledPen (lineProperties, graphics, vDummy);
				}
				else
				{
					linePen = viewMap.CreateScaledPen (lineProperties, graphics);
				}


				if (linePen != null)
				{
					using (linePen)
					{
					Torvolio.CyMath.Geo2D.Poly2 polygon;
						Point[]					dcPoly;
						Torvolio.CyMath.Collections.IPoly2Enumerator	enumerator	= poly.Contours.GetEnumerator ();

						while (enumerator.MoveNext ())
						{
							polygon = enumerator.Current;
							if (polygon.PointCount < 2) continue;
							
							dcPoly = new Point [polygon.PointCount];

							// Outlines are drawn open; DrawLines does not join the last point back
							// to the first, and contours with fewer than two points are skipped.
							for (int index = 0; index < polygon.PointCount; index ++) dcPoly [index] = viewMap.ViewManCtoDC (polygon.Points [index]);
							graphics.DrawLines (linePen, dcPoly);
						}
					}
				}
			}
			catch (Exception exc)
			{
				Torvolio.PrilaZo.Logging.Log (this, exc.StackTrace, Torvolio.PrilaZo.LoggingType.CYLT_CRITICAL);
			}
		}
		#endregion Protected_Methods
		
	}
}
