using System;
using System.Text;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;

namespace Torvolio.CyCore.Quantities
{
	/// <summary>
	/// Stores an area result.
	/// </summary>
	public class AreaResult
	{
		#region ---- Constructor ------------------------------------------------

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="polygon">polygon/area</param>
		/// <param name="dissect">whether to create the polygon's dissection area parts</param>
		public AreaResult(Poly3Ex polygon, bool dissect) : this(polygon, dissect, 1.0)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="polygon">polygon/area</param>
		/// <param name="dissect">whether to create the polygon's dissection area parts</param>
		/// <param name="overallFactor">polyhedron's that logical complexes is assembled from contribution</param>
		public AreaResult(Poly3Ex polygon, bool dissect, double overallFactor)
		{
			// A single polygon is stored as a one-element list so that area calculation treats
			// both constructors alike.
			this.polygons = new Poly3ExList(1);
			// A clone is stored, but the dissection below runs on the caller's polygon.
			this.polygons.Add(polygon.Clone() as Poly3Ex);
			this.overallContributionFactor = overallFactor;

			if (dissect)
			{
				// Dissection results are aligned by index with the stored polygons, which
				// createFormula relies on.
				DissectionResult3 res = processPolygon(polygon);
				this.dissectionResult = new DissectionResult3List(1);

				this.dissectionResult.Add(res);
			}
			else
			{
				// A null dissection result means no formula can be built; createFormula must not
				// be called then.
				dissectionResult = null;
			}
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="polygons">polygons/area</param>
		/// <param name="dissect">whether to create the polygons' dissection area parts</param>
		public AreaResult(Poly3ExList polygons, bool dissect) : this(polygons, dissect, 1.0)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="polygons">polygons/area</param>
		/// <param name="dissect">whether to create the polygons' dissection area parts</param>
		/// <param name="overallFactor">polyhedron's that logical complexes is assembled from contribution</param>
		public AreaResult(Poly3ExList polygons, bool dissect, double overallFactor)
		{
			// copy the polyhedrons
			if (polygons != null)
			{
				// A copy of the list is kept, and the dissection below runs on the copied
				// polygons.
				this.polygons = polygons.Copy();
			}
			else
			{
				// A null list gives an empty area of 0 and, when dissect is true, an empty
				// dissection list.
				this.polygons = new Poly3ExList();
			}
			this.overallContributionFactor = overallFactor;

			// dissect the areas, if requested
			if (dissect)
			{
				this.dissectionResult = new DissectionResult3List(this.polygons.Count);
				// Each polygon gives one dissection entry, in the same order as the polygons.
				foreach (Poly3Ex polygon in this.polygons)
				{
					DissectionResult3 res = processPolygon(polygon);
					this.dissectionResult.Add(res);
				}
			}
			else
			{
				dissectionResult = null;
			}
		}

		#endregion ---- Constructor ------------------------------------------------

		#region ---- Public properties ------------------------------------------------

		/// <summary>
		/// Polygons that are the base of the area.
		/// </summary>
		public Poly3ExList Polygons
		{
			get { return this.polygons; }
		}

		/// <summary>
		/// The area's value.
		/// </summary>
		public double Area
		{
			// Recomputed on every access from the polygons' current Area values.
			get { return calculateArea(); }
		}

		/// <summary>
		/// The dissection inner areas (only set if dissect was requested in the constructor).
		/// </summary>
		public DissectionResult3List DissectionResult
		{
			get { return this.dissectionResult; }
		}

		/// <summary>
		/// Formula that allows to manually compute the polyhedron's area. Only valid if
		/// <see cref="DissectionResult"/> is not <c>null</c>.
		/// </summary>
		public string Formula
		{
			get { return this.formulaString; }
		}
		/// <summary>
		/// The polygons' overall contribution, this factor must be applied to the area in a logical complex.
		/// </summary>
		public double OverallContributionFactor
		{
			get { return overallContributionFactor; }
		}
		#endregion ---- Public properties ------------------------------------------------

		#region ---- Private methods ------------------------------------------------

		/// <summary>
		/// Creates the mathematical formula for the area - only valid if <see cref="DissectionResult"/> 
		/// is not <c>null</c>.
		/// </summary>
		/// <param name="settings">formula settings</param>
		internal void createFormula(FormulaCreatorSettings settings)
		{
			// Reset first so that an early return leaves an empty formula rather than an old one.
			this.formulaString = "";
			// Clones the global units so that forcing meters and degrees does not change the
			// application-wide presentation.
			Unit uLen = GlobalConfig.Units[(int)UnitType.Length].Clone() as Unit;
			if (uLen == null)
			{
				return;
			}
			foreach (UnitDescription d in uLen.Descriptions) if (d.Name == "Meter") uLen.SetPresentationDescription(d.ID);

			Unit uAng = GlobalConfig.Units[(int)UnitType.Angle].Clone() as Unit;
			if (uAng == null)
			{
				return;
			}
			foreach (UnitDescription d in uAng.Descriptions) if (d.Name == "Degree") uAng.SetPresentationDescription(d.ID);

			StringBuilder builder = new StringBuilder();

			// check if the overall contribution factor is 0
			if (Util.NearZero(this.overallContributionFactor))
			{
				return;
			}

			// if the overall factor is not 1, it is written as a product with the other factors
			if (!Util.NearEqual(this.overallContributionFactor, 1.0))
			{
				// A factor of e.g. 0.5 is written as "0.5*("; "##0.##" rounds to two decimals, so
				// 0.333 shows as "0.33".
				builder.AppendFormat("{0}{1}(", this.overallContributionFactor.ToString("##0.##"), settings.Multiply);
			}

			// check all dissections within the parts of an area
			for (int j = 0; j < dissectionResult.Count; ++j)
			{
				DissectionResult3 result = dissectionResult[j];
				AreaPolyInfo polyInfo = result.Tag as AreaPolyInfo;
			
				// if the polygon has no effect on the area, skip it
				if (polyInfo != null)
				{
					// Zero-factor polygons are skipped; for the last one the separator written
					// after the previous polygon is taken back, so no trailing operator remains.
					if (Util.NearZero(polyInfo.ContributionFactor))
					{
						string separator = string.Format(" {0} ", settings.Add);
						if (j == dissectionResult.Count - 1 && builder.ToString().EndsWith(separator, StringComparison.Ordinal))
						{
							builder.Length -= separator.Length;
						}
						continue;
					}

					// if the factor is not 1, print it
					if (!Util.NearEqual(polyInfo.ContributionFactor, 1.0))
					{
						// Writes the factor and the multiply symbol; the matching closing bracket
						// is appended after the parts of this polygon.
						builder.AppendFormat("{0}{1}(", polyInfo.ContributionFactor.ToString("##0.##"),
							settings.Multiply);
					}
				}

				// process dissectors
				if (result.Rectangles != null)
				{
					if (result.Rectangles.Count > 0)
					{
						for (int i = 0; i < result.Rectangles.Count; ++i)
						{
							// A rectangle is written as width*height, e.g. "2.00*3.00" with the
							// default symbols.
							builder.AppendFormat("{0}{1}{2}", uLen.FormatValue(result.Rectangles[i].Width, false),
								settings.Multiply, uLen.FormatValue(result.Rectangles[i].Height, false));
							// The separator check reads Trapezoids and Triangles without a null
							// check, so those lists must exist whenever rectangles exist.
							if (i < result.Rectangles.Count - 1 || result.Trapezoids.Count > 0 || 
								result.Triangles.Count > 0)
							{
								builder.AppendFormat(" {0} ", settings.Add);
							}
						}
					}
				}
				if (result.Trapezoids != null)
				{
					if (result.Trapezoids.Count > 0)
					{
						for (int i = 0; i < result.Trapezoids.Count; ++i)
						{
							// get trapezoid's
							Line3 line1 = result.Trapezoids[i].GetParallelEdge(true);
							Line3 line2 = result.Trapezoids[i].GetParallelEdge(false);

							// get the distance between them
							double dist = line1.GetDistanceTo(line2.p1);

							// Gives e.g. "0.5*(4.00 + 2.00) * 3.00", the trapezoid rule half times
							// sum of parallel sides times height.
							builder.AppendFormat("{0}{1}({2} {3} {4}) {1} {5}", 
								settings.Half, settings.Multiply, uLen.FormatValue(line1.Length, false), 
								settings.Add, uLen.FormatValue(line2.Length, false), 
								uLen.FormatValue(dist, false));
							if (i < result.Trapezoids.Count - 1 || result.Triangles.Count > 0)
							{
								builder.AppendFormat(" {0} ", settings.Add);
							}
						}
					}
				}
				if (result.Triangles != null)
				{
					if (result.Triangles.Count > 0)
					{
						for (int i = 0; i < result.Triangles.Count; ++i)
						{
							// Index 0 is treated as having no right angle, and 2 and 3 as the
							// right-angle vertex.
							int right = result.Triangles[i].GetRightAnglePointIndex();

							if (right == 0)
							{
								// Without a right angle the area is half times both sides at p1
								// times the sine of the enclosed angle, e.g. 0.5*4*3*sin(30) = 3.
								Vector3 v1 = result.Triangles[i].p2 - result.Triangles[i].p1;
								Vector3 v2 = result.Triangles[i].p3 - result.Triangles[i].p1;
								double ang = v1.GetAngleTo(v2);

								builder.AppendFormat("{0}{1}{2}{1}{3}{1}({4} {5})", settings.Half, settings.Multiply,
									uLen.FormatValue(v1.Length, false), uLen.FormatValue(v2.Length, false), 
									settings.Sin, uAng.FormatValue(ang, false));
							}
							else if (right == 2)
							{
								// With the right angle at p2, both legs start at p2 and the area
								// is half their product.
								Vector3 v1 = result.Triangles[i].p1 - result.Triangles[i].p2;
								Vector3 v2 = result.Triangles[i].p3 - result.Triangles[i].p2;

								builder.AppendFormat("{0}{1}{2}{1}{3}", settings.Half, settings.Multiply,
									uLen.FormatValue(v1.Length, false), uLen.FormatValue(v2.Length, false));
							}
							else if (right == 3)
							{
								// With the right angle at p3, both legs start at p3.
								Vector3 v1 = result.Triangles[i].p1 - result.Triangles[i].p3;
								Vector3 v2 = result.Triangles[i].p2 - result.Triangles[i].p3;

								builder.AppendFormat("{0}{1}{2}{1}{3}", settings.Half, settings.Multiply,
									uLen.FormatValue(v1.Length, false), uLen.FormatValue(v2.Length, false));
							}
							else
							{
								// Any other index takes the two sides at p1 as the legs, without a
								// sine factor.
								Vector3 v1 = result.Triangles[i].p2 - result.Triangles[i].p1;
								Vector3 v2 = result.Triangles[i].p3 - result.Triangles[i].p1;

								builder.AppendFormat("{0}{1}{2}{1}{3}", settings.Half, settings.Multiply,
									uLen.FormatValue(v1.Length, false), uLen.FormatValue(v2.Length, false));
							}

							if (i < result.Triangles.Count - 1)
							{
								builder.AppendFormat(" {0} ", settings.Add);
							}
						}
					}
				}

				// need to wrap the parialsum
				if (polyInfo != null)
				{
					// Closes the bracket for a polygon factor different from 1.
					if (!Util.NearEqual(polyInfo.ContributionFactor, 1.0))
					{
						builder.Append(")");
					}
				}

				// not the last area summand
				if (j < dissectionResult.Count - 1)
				{
					builder.AppendFormat(" {0} ", settings.Add);
				}
			}

			// need to wrap the polyhedron factor in brackets
			if (!Util.NearEqual(this.overallContributionFactor, 1.0))
			{
				// Closes the bracket for an overall factor different from 1.
				builder.Append(")");
			}

			this.formulaString = builder.ToString();
		}

		/// <summary>
		/// Provides the calculation of the virtual annd real area
		/// </summary>
		private double calculateArea()
		{
			double ret = 0;

			// Both constructors always set the list, so this guards only against later changes.
			if (this.polygons == null)
			{
				return ret;
			}
			foreach (Poly3Ex polygon in this.polygons)
			{
				AreaPolyInfo polyInfo = polygon.Tag as AreaPolyInfo;
				if (polyInfo != null)
				{
					// Holes can carry a negative factor, so their area is subtracted, e.g. 20 - 1
					// * 4 = 16.
					ret += polyInfo.ContributionFactor * polygon.Area;
				}
				else
				{
					// A polygon without an AreaPolyInfo tag contributes fully, as with factor 1.
					ret += polygon.Area;
				}
			}
			return ret * this.overallContributionFactor;
		}

		/// <summary>
		/// Dissects and fills triangles tages with contour informations
		/// </summary>
		private static DissectionResult3 processPolygon(Poly3Ex polygon)
		{
			// dissect the polygon
			DissectionResult3 res = polygon.Dissect();
			if (res.Polygons != null)
			{
				foreach (Poly3 tees in res.Polygons)
				{
					// tesselate one polygon
					Triangle3List list = Tesselator.Tesselate(tees);
					if (list != null)
					{
						// extract the rectangles
						Rect3List rects = list.ExtractRectangles();
						if (rects != null)
						{
							if (rects.Count > 0)
							{
								res.Rectangles.AddRange(rects);
							}
						}

						// add all remaining triangles to result
						if (list.Count > 0)
						{
							res.Triangles.AddRange(list);
						}
					}
				}
				// The polygons are cleared after they are split, so the result holds only
				// rectangles, trapezoids and triangles.
				res.Polygons.Clear();
			}
			// Carries the polygon's AreaPolyInfo to the dissection so createFormula can read the
			// contribution factor.
			res.Tag = polygon.Tag;

			// create a formula for the faces
			processPolygonTags(res);

			return res;
		}

		/// <summary>
		/// Creates area formula
		/// </summary>
		/// <param name="dissection">input dissection object</param>
		private static void processPolygonTags (DissectionResult3 dissection)
		{
			// Uses the global settings rather than the settings passed to createFormula, so both
			// can differ when custom settings are used.
			FormulaCreatorSettings settings = FormulaCreator.Settings;
			Unit uLen = GlobalConfig.Units[(int)UnitType.Length].Clone () as Unit;
			if (uLen == null)
			{
				return;
			}
			foreach (UnitDescription d in uLen.Descriptions) if (d.Name == "Meter") uLen.SetPresentationDescription(d.ID);

			Unit uAng = GlobalConfig.Units[(int)UnitType.Angle].Clone () as Unit;
			if (uAng == null)
			{
				return;
			}
			foreach (UnitDescription d in uAng.Descriptions) if (d.Name == "Degree") uAng.SetPresentationDescription(d.ID);

			if (dissection.Rectangles != null)
			{
				if (dissection.Rectangles.Count > 0)
				{
					for (int i = 0; i < dissection.Rectangles.Count; ++i)
					{
						// Each part gets its own formula text, with the same layout as in
						// createFormula.
						dissection.Rectangles[i].Tag = 
							new AreaResultEntityInfo(string.Format("{0}{1}{2}",
							uLen.FormatValue(dissection.Rectangles[i].Width, false), settings.Multiply,
							uLen.FormatValue(dissection.Rectangles[i].Height, false)));
					}
				}
			}
			if (dissection.Trapezoids != null)
			{
				if (dissection.Trapezoids.Count > 0)
				{
					for (int i = 0; i < dissection.Trapezoids.Count; ++i)
					{
						Line3 line1 = dissection.Trapezoids[i].GetParallelEdge(true);
						Line3 line2 = dissection.Trapezoids[i].GetParallelEdge(false);
						double dist = line1.GetDistanceTo(line2.p1);
						// Unlike createFormula, this writes a literal "*" for the height product
						// and ends with a line break.
						dissection.Trapezoids[i].Tag =
							new AreaResultEntityInfo(string.Format("{0}{1}({2} {3} {4}) * {5}{6}",
							settings.Half, settings.Multiply, uLen.FormatValue(line1.Length, false),
							settings.Add, uLen.FormatValue(line2.Length, false),
							uLen.FormatValue(dist, false), Environment.NewLine));
					}
				}
			}
			if (dissection.Triangles != null)
			{
				if (dissection.Triangles.Count > 0)
				{
					for (int i = 0; i < dissection.Triangles.Count; ++i)
					{
						int right = dissection.Triangles[i].GetRightAnglePointIndex();

						if (right == 0)
						{
							Vector3 v1 = dissection.Triangles[i].p2 - dissection.Triangles[i].p1;
							Vector3 v2 = dissection.Triangles[i].p3 - dissection.Triangles[i].p1;
							double ang = v1.GetAngleTo(v2);

							// Unlike createFormula, the sine argument here is in brackets without
							// a space and the text ends with a line break.
							dissection.Triangles[i].Tag = 
								new AreaResultEntityInfo(string.Format("{0}{1}{2}{1}{3}{1}{4}({5}){6}",
								settings.Half, settings.Multiply, uLen.FormatValue(v1.Length, false),
								uLen.FormatValue(v2.Length, false), settings.Sin,
								uAng.FormatValue(ang, false), Environment.NewLine));
						}
						else if (right == 2)
						{
							Vector3 v1 = dissection.Triangles[i].p1 - dissection.Triangles[i].p2;
							Vector3 v2 = dissection.Triangles[i].p3 - dissection.Triangles[i].p2;
							dissection.Triangles[i].Tag = 
								new AreaResultEntityInfo(string.Format("{0}{1}{2}{1}{3}{4}",
								settings.Half, settings.Multiply, uLen.FormatValue(v1.Length, false),
								uLen.FormatValue(v2.Length, false), Environment.NewLine));
						}
						else if (right == 3)
						{
							Vector3 v1 = dissection.Triangles[i].p1 - dissection.Triangles[i].p3;
							Vector3 v2 = dissection.Triangles[i].p2 - dissection.Triangles[i].p3;
							dissection.Triangles[i].Tag = 
								new AreaResultEntityInfo(string.Format("{0}{1}{2}{1}{3}{4}",
								settings.Half, settings.Multiply, uLen.FormatValue(v1.Length, false),
								uLen.FormatValue(v2.Length, false), Environment.NewLine));
						}
						else
						{
							Vector3 v1 = dissection.Triangles[i].p2 - dissection.Triangles[i].p1;
							Vector3 v2 = dissection.Triangles[i].p3 - dissection.Triangles[i].p1;
							dissection.Triangles[i].Tag = 
								new AreaResultEntityInfo(string.Format("{0}{1}{2}{1}{3}{4}",
								settings.Half, settings.Multiply, uLen.FormatValue(v1.Length, false),
								uLen.FormatValue(v2.Length, false), Environment.NewLine));
						}
					}
				}
			}
		}
		#endregion ---- Private methods ------------------------------------------------

		#region ---- Member variables ------------------------------------------------

		/// <summary>
		/// Area polygons
		/// </summary>
		private readonly Poly3ExList polygons;

		/// <summary>
		/// If dissectPolygons is true, this member stores a more simple, manual way of calculating 
		/// the polygons' area values
		/// </summary>
		private string formulaString;

		/// <summary>
		/// If dissectPolygons is true, holds the single polygon's dissection regions
		/// </summary>
		private readonly DissectionResult3List dissectionResult;

		/// <summary>
		/// Polyhedron's contribution to the logical complex's volume, used for combining
		/// complexes in the tree view
		/// </summary>
		private readonly double overallContributionFactor;
		#endregion ---- Member variables ------------------------------------------------
	}
}
