/*
 * Turns measured geometry into formula text. LengthResult holds a polygon list, and its
 * createFormula writes every edge length joined by the add text from the settings. VolumeResult
 * keeps a clone of a solid and, when told to dissect, the parts returned by Solid.Dissect. Its
 * createFormula writes one term per part, picked by the part's face count (pyramid, prism,
 * triangle prism or cone), or the plain volume for a part that is not primitive, and joins the
 * terms with the add text. Formula is null until createFormula has run, so it must be called
 * before Formula is read.
 */
#region using Directives

using System;
using System.Text;


using Torvolio.PrilaZo;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyPlugIn;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;

using Infragistics.Win;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinToolbars;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

#endregion

namespace Torvolio.CyCore.Quantities
{
    //--------------------------------------------------------------
    //	LengthResult
    //--------------------------------------------------------------

    #region LengthResult

    /// <summary>
    /// Creator of linear length formula.
    /// </summary>
    public class LengthResult
    {
        #region Construction / Destruction

        /// <summary>
        /// Polygons whose edges make up the formula; set by either constructor and read by
        /// createFormula.
        /// </summary>
        private Poly3List             m_polygons;
        private string                m_formula;

        /// <summary>
        /// Wraps one polygon as a list of one element, storing the result of polygon.Clone()
        /// instead of the passed instance.
        /// </summary>
        public LengthResult(Poly3 polygon)
        {
            this.m_polygons = new Poly3List(1);

            this.m_polygons.Add((Poly3) polygon.Clone());
        }

        public LengthResult(Poly3List polygons)
        {
            // Keeps the result of polygons.Copy() instead of the caller's list object.
            this.m_polygons = polygons.Copy();
        }

        /// <summary>
        /// Get Polygons
        /// </summary>
        public Poly3List Polygons
        {
            [System.Diagnostics.DebuggerStepThrough()]
            get { return this.m_polygons; }
        }

        /// <summary>
        /// Get formula string
        /// </summary>
        public string Formula
        {
            [System.Diagnostics.DebuggerStepThrough()]
            get { return m_formula; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Builds one flat sum: each edge of each polygon gives one FORMULA_LENGTH term, with the
        /// add text between the edges of a polygon and again between polygons. Example: two
        /// triangles give six length terms and five add symbols, four inside the polygons and one
        /// between them. A null or empty list yields an empty string, not null.
        /// </summary>
        internal void createFormula(FormulaCreatorSettings settings)
        {
            if ((m_polygons == null) || (m_polygons.Count < 1))
            {
                m_formula = string.Empty;
                return;
            }

            StringBuilder valueString = new StringBuilder();

            #region Calculate and Set Data

            // One Line3 is reused for every edge: GetEdge fills it and its Length is read right
            // after, before the next edge overwrites it.
            Line3 l3 = new Line3();

            for (int ip = 0; ip < m_polygons.Count; ip++)
            {
                Poly3 p = m_polygons[ip];

                for (int il = 0; il < p.EdgeCount; il++)
                {
                    p.GetEdge(il, l3);

                    valueString.AppendFormat(Resources.FORMULA_LENGTH, l3.Length);

                    // No add text after the last edge of a polygon; the join to the next polygon
                    // is written at the polygon level below.
                    if (il < p.EdgeCount - 1)
                    {
                        valueString.AppendFormat(Resources.FORMULA_ADD, settings.Add);
                    }
                }

                if (ip < m_polygons.Count - 1)
                {
                    valueString.AppendFormat(Resources.FORMULA_ADD, settings.Add);
                }
            }

            #endregion

            // Replaces any earlier formula, so calling again with other settings gives the new
            // text.
            m_formula = valueString.ToString();
        }

        #endregion
    }

    #endregion

    //--------------------------------------------------------------
    //	VolumeResult
    //--------------------------------------------------------------

    #region VolumeResult

    /// <summary>
    /// Creator of volume formula.
    /// </summary>
    public class VolumeResult
    {
        #region Construction / Destruction

        /// <summary>
        /// Clone of the input solid, exposed through Solid; the formula is built from the dissected
        /// parts, not from this clone.
        /// </summary>
        private readonly Solid m_solid;
        private string m_formula;
        /// <summary>
        /// Parts from Solid.Dissect, or null when the constructor was told not to dissect, in which
        /// case createFormula leaves the formula empty.
        /// </summary>
        private readonly SolidCollList m_dissected_parts;

        /// <summary>
        /// Dissects the passed solid, not the clone, using FormulaCreator.DissectionSettings as
        /// they are at construction time; later changes to those settings do not affect this
        /// result.
        /// </summary>
        public VolumeResult(Solid solid, Boolean dissect)
        {
              // local solid for formula
              this.m_solid = (Solid) solid.Clone();

              // create cutted parts
              if (dissect)
                  this.m_dissected_parts = solid.Dissect(FormulaCreator.DissectionSettings);
              else
                  this.m_dissected_parts = null;
        }

        /// <summary>
        /// Get solid
        /// </summary>
        public Solid Solid
        {
            [System.Diagnostics.DebuggerStepThrough()]
            get { return m_solid; }
        }

        /// <summary>
        /// Get formula string
        /// </summary>
        public string Formula
        {
            [System.Diagnostics.DebuggerStepThrough()]
            get { return m_formula; }
        }

        /// <summary>
        /// Get result object
        /// </summary>
        public SolidCollList Result
        {
            [System.Diagnostics.DebuggerStepThrough()]
            get { return m_dissected_parts; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Walks the parts in order and writes one term per usable part, chosen by face count: 5
        /// for a pyramid, 6 for a prism, 7 for a triangle prism and 4 for a cone. A part below the
        /// volume threshold, a part whose shape check fails, or a part with another face count
        /// writes nothing, so the formula can hold fewer terms than there are parts.
        /// </summary>
        internal void createFormula(FormulaCreatorSettings settings)
        {
            // Cleared first so that every early return below leaves an empty string rather than an
            // earlier formula.
            m_formula = String.Empty;

            if ( (m_dissected_parts == null) || (m_dissected_parts.Count == 0) ) return;

            // unit formats lengths, unitA formats the angle in the angle styles and unitV formats
            // the plain volume of parts that are not primitive. If any of the three lookups does
            // not give a Unit, the method stops with an empty formula.
            Unit  unit      = GlobalConfig.Units[1].Clone() as Unit;
            if (unit == null) return;

            unit.SetPresentationDescription(0);

            Unit  unitA      = GlobalConfig.Units[2].Clone() as Unit;
            if (unitA == null) return;

            unitA.SetPresentationDescription(1);

            Unit  unitV      = GlobalConfig.Units[11].Clone() as Unit;
            if (unitV == null) return;

            unitV.SetPresentationDescription(0);

            StringBuilder valueString = new StringBuilder();

            for (Int32 ipart = 0; ipart < m_dissected_parts.Count; ipart++)
            {
                Solid  solid = m_dissected_parts[ipart];
                Double vol   = solid.Volume();
                // Length of the text before this part's term. The add text is inserted at this
                // position afterwards, but only when text precedes it. Example: if the first term
                // is 9 characters long, termStart is 9 for the second part; its term is appended
                // and the add text is inserted at index 9, between the two terms.
                Int32  termStart = valueString.Length;

                // Small parts are dropped before any other check, so they write neither a term nor
                // an add symbol, and nothing is logged for them.
                if (vol < settings.VolumeThreshold) continue;

                // only work at primitive solids
                if (!solid.IsPrimitve)
                {
                    Logging.Log(
                               this,
                               Resources.FORMSTAMP_LOG_TITLE,
                               Resources.FORMSTAMP_LOG_NOVOLFORM,
                               LoggingType.Error);

                    // A part that is not primitive still contributes its computed volume as a
                    // number after the error is logged, so the sum covers every part above the
                    // threshold.
                    valueString.Append(unitV.FormatValue(vol, false));

                    // The add symbol has to be written here because the continue skips
                    // the shared joiner at the end of the loop.
                    if (termStart > 0)
                    {
                        valueString.Insert(termStart, String.Format(Resources.FORMULA_ADD, settings.Add));
                    }
                    continue;
                }

                // Create Poly3Ex floor area
                Poly3ExList polys = solid.FacesPolys();

                // check of volume information
                if (polys.Count == 5)
                {
                    #region Pyramid volume => 1/3 A * h

                    // first and second end up as the first and the last triangle met in face
                    // order; base_poly ends up as the last face that is not a triangle.
                    Poly3Ex first   = null;
                    Poly3Ex second  = null;
                    Poly3Ex base_poly = null; // base area


                    Int32 triangles = 0;
                    // Search sides and base
                    // For pyramide example:
                    //    - four triangles as sides of the pyramid
                    //    - one rectangle as base
                    foreach (Poly3Ex poly in polys)
                    {
                        // count triangles
                        if (poly.Contours[0].PointCount == 3)
                        {
                            triangles++;

                            if (first == null)
                            {
                                first = poly;
                            }
                            else
                            {
                                second = poly;
                            }
                        }
                        else
                        {
                            base_poly = poly; // not a triangle
                        }
                    }

                    // check if we have correct components for area computation.
                    // if bottom polygon is a rectangle then compute effectively
                    if ((base_poly != null) && (triangles == 4) && base_poly.Contours[0].IsRectangle)
                    {
                        // The two rectangle sides are read from consecutive corners, 0 to 1 and 1
                        // to 2.
                        Double length = base_poly.Contours[0].Points[0].GetDistanceTo(base_poly.Contours[0].Points[1]);
                        Double width  = base_poly.Contours[0].Points[1].GetDistanceTo(base_poly.Contours[0].Points[2]);

                        var floor_plane = base_poly.Contours[0].GetPolygonPlane();

                        // check whether floor area is reachable (usually I would check whether its positive/ or negative z-axis, but here I check for parallel axis)
                        if (!floor_plane.Normal.NearEqual(Vector3.unitZ))
                            if (!floor_plane.Normal.NearEqual(Vector3.negativeUnitZ))
                                 Logging.Log( this, Resources.FORMSTAMP_LOG_TITLE, Resources.FORMSTAMP_LOG_UNREACHBLE_VOLFORM, LoggingType.Error);


                        // The height comes from the bounding box of all faces, not from the apex.
                        // The term is written even when the error above was logged.
                        var height = polys.GetBBox().Height;

                        valueString.AppendFormat(Resources.FORMULA_PYRAMID_VOL_LENGTH_STYLE, settings.Third, settings.Multiply, unit.FormatValue(length, false), unit.FormatValue(width, false), unit.FormatValue(height, false));
                    }
                    else if ((first != null) && (second != null))
                    {
                        // get mid points of the first and second triangle (of the four)
                        Vector3 first_mid  = first.Contours[0].GetCenter();
                        Vector3 second_mid = second.Contours[0].GetCenter();

                        // In this fallback the height is the distance between the centers of the
                        // first and the last triangle found.
                        Double height = first_mid.GetDistanceTo(second_mid);

                        // get length of the equilateral triangle
                        Triangle3 tri = new Triangle3(first.Contours[0]);

                        // An index of 0 leads to the form with two sides and the sine of their
                        // angle, both sides taken from p1. An index of 1, 2 or 3 takes the two
                        // sides meeting at p1, p2 or p3 and uses the length form; any other value
                        // falls back to the sides from p1.
                        Int32 rightAngleIndex = tri.GetRightAnglePointIndex();

                        if (rightAngleIndex == 0)
                        {
                            Vector3 v1 = tri.p2 - tri.p1;
                            Vector3 v2 = tri.p3 - tri.p1;
                            Double angle = v1.GetAngleTo(v2);

                            // Written with settings.Half, the two side lengths, settings.Sin with
                            // the angle formatted by unitA, and the height.
                            valueString.AppendFormat(Resources.FORMULA_PYRAMID_VOL_ANGLE_STYLE, settings.Half, settings.Multiply, unit.FormatValue(v1.Length, false), unit.FormatValue(v2.Length, false), settings.Sin, unitA.FormatValue(angle, false), unit.FormatValue(height, false));
                        }
                        else
                        {
                            Vector3 v1;
                            Vector3 v2;
                            switch (rightAngleIndex)
                            {
                                case 1:
                                    {
                                        v1 = tri.p2 - tri.p1;
                                        v2 = tri.p3 - tri.p1;
                                    }
                                    break;
                                case 2:
                                    {
                                        v1 = tri.p1 - tri.p2;
                                        v2 = tri.p3 - tri.p2;
                                    }
                                    break;
                                case 3:
                                    {
                                        v1 = tri.p1 - tri.p3;
                                        v2 = tri.p2 - tri.p3;
                                    }
                                    break;
                                default:
                                    v1 = tri.p2 - tri.p1;
                                    v2 = tri.p3 - tri.p1;
                                    break;
                            }

                            valueString.AppendFormat(Resources.FORMULA_PYRAMID_VOL_LENGTH_STYLE, settings.Half, settings.Multiply, unit.FormatValue(v1.Length, false), unit.FormatValue(v2.Length, false), unit.FormatValue(height, false));
                        }
                    }
                    else
                    {
                        // Fewer than two triangles: nothing is written, and continue also skips
                        // the shared add step.
                        Logging.Log(this, Resources.FORMSTAMP_LOG_TITLE, Resources.FORMSTAMP_LOG_UNREACHBLE_VOLFORM, LoggingType.Error);
                        continue;
                    }

                    #endregion
                }
                else if (polys.Count == 6)
                {
                    #region Prism volume => A * h

                    // Six faces: the first face of four points is taken as one end (a face of a
                    // merged part may keep the seam's points), and the opposite end is looked for
                    // by its reversed normal.
                    Poly3Ex first  = polys.Find(p => p.Contours[0].PointCount == 4) ?? polys[0];
                    // Stays null unless some face has a normal near the inverse of the first
                    // face's normal.
                    Poly3Ex second = null;

                    // get inverted normal of area
                    Vector3 invNormal = first.Contours[0].GetPolygonPlane().Normal.Inverted();
                    // search area with parallel normal
                    // in other words: search base area, given by the inverted normal of the first poly in polys
                    for (Int32 j = 0; j < polys.Count; j++)
                    {
                        if (polys[j].GetPolygonPlane().Normal.NearEqual(invNormal))
                        {
                            second = polys[j];
                            break;
                        }
                    }

                    // wrong normal case
                    if (second == null)
                    {
                        Logging.Log(
                                   this,
                                   Resources.FORMSTAMP_LOG_TITLE,
                                   Resources.FORMSTAMP_LOG_WRONGNORMAL_VOLFORM,
                                   LoggingType.Error);

                        continue;
                    }

                    // retrieve distances
                    Double dist1 = first.Contours[0].Points[0].GetDistanceTo(first.Contours[0].Points[1]);
                    // dist1 and dist2 are the sides at corners 0 to 1 and 1 to 2 of the first
                    // face, and dist3 is the distance between the centers of the two opposite
                    // faces. Example: a 2 by 3 end face whose opposite face center lies 4 away
                    // gives the values 2, 3 and 4.
                    Double dist2 = first.Contours[0].Points[1].GetDistanceTo(first.Contours[0].Points[2]);
                    Vector3 first_mid = first.Contours[0].GetCenter();
                    Vector3 second_mid = second.Contours[0].GetCenter();
                    Double dist3 = first_mid.GetDistanceTo(second_mid);

                    // format value string
                    valueString.AppendFormat(Resources.FORMULA_PRISM_VOL_STYLE, unit.FormatValue(dist1, false), settings.Multiply, unit.FormatValue(dist2, false), unit.FormatValue(dist3, false));

                    #endregion
                }
                else if (polys.Count == 7)
                {
                    #region Triangle prism volume => 2/3 A * h

                    // base_poly keeps the last face that is not a triangle and whose normal is
                    // near negative Z; the term needs exactly four triangles and that face as a
                    // rectangle.
                    Poly3Ex base_poly = null; // base area
                    Int32 triangles = 0;
                    // Search sides and base
                    foreach (Poly3Ex poly in polys)
                    {
                        // count triangles
                        if (poly.Contours[0].PointCount == 3)
                        {
                            triangles++;
                        }
                        else
                        {
                            // negativeUnitZ defines our base area
                            if (poly.Contours[0].GetPolygonPlane().Normal.NearEqual(Vector3.negativeUnitZ))
                            {
                                base_poly = poly; // not a triangle
                            }
                        }
                    }

                    // check if we have correct components for area computation.
                    // check whether its a square (actually triangular prism) , if yes we can compute the volume effectively.
                    if ((base_poly != null) && (triangles == 4) && base_poly.Contours[0].IsRectangle)
                    {
                        var length = base_poly.Contours[0].Points[0].GetDistanceTo(base_poly.Contours[0].Points[1]);
                        var width = base_poly.Contours[0].Points[1].GetDistanceTo(base_poly.Contours[0].Points[2]);

                        var floor_plane = base_poly.Contours[0].GetPolygonPlane();

                        // check whether floor area is reachable (usually I would check whether its positive/ or negative z-axis, but here I check for parallel axis)
                        if (!floor_plane.Normal.NearEqual(Vector3.unitZ))
                            if (!floor_plane.Normal.NearEqual(Vector3.negativeUnitZ))
                                Logging.Log(this, Resources.FORMSTAMP_LOG_TITLE, Resources.FORMSTAMP_LOG_UNREACHBLE_PRISM_VOLFORM, LoggingType.Error);

                        // Uses settings.TwoThird with the same format resource as the pyramid, the
                        // two base sides and the bounding-box height. A base that is not
                        // horizontal only logs an error.
                        var height = polys.GetBBox().Height;
                        valueString.AppendFormat(Resources.FORMULA_PYRAMID_VOL_LENGTH_STYLE, settings.TwoThird, settings.Multiply, unit.FormatValue(length, false), unit.FormatValue(width, false), unit.FormatValue(height, false));
                    }
                    else
                    {
                        // No base, a wrong triangle count or a base that is not a rectangle: the
                        // error is logged and the part gives no term.
                        Logging.Log(this, Resources.FORMSTAMP_LOG_TITLE, Resources.FORMSTAMP_LOG_UNREACHBLE_PRISM_VOLFORM, LoggingType.Error);
                        continue;
                    }


                    #endregion
                }
                else if (polys.Count == 4)
                {
                    #region Cone volume => 1/3 A * h

                    // search the poly for a triangle as side and for the base
                    Poly3Ex  circle     = null;

                    // Triangles are counted over all four faces. circle becomes the last face
                    // whose normal is near negative Z, and that face can itself be one of the
                    // triangles.
                    Int32    triangles  = 0;

                    // Search sides and base
                    foreach (Poly3Ex poly in polys)
                    {
                        //triangles
                        if (poly.Contours[0].PointCount == 3)
                        {
                            triangles++;
                        }

                        // base area
                        if (poly.Contours[0].GetPolygonPlane().Normal.NearEqual(Vector3.negativeUnitZ))
                        {
                            circle = poly;
                        }
                    }

                    // check if we have correct components for area computation.
                    if ((circle != null) && (triangles == 4))
                    {
                        // With four faces and four triangles required, the base found is a
                        // triangle. Its sides feed the term together with settings.Third and
                        // settings.Half, and the height comes from the bounding box.
                        Double height = polys.GetBBox().Height;

                        // get length of the equilateral triangle
                        Triangle3 tri = new Triangle3(circle.Contours[0]);

                        Int32 rightAngleIndex = tri.GetRightAnglePointIndex();

                        if (rightAngleIndex == 0)
                        {
                            Vector3 v1 = tri.p2 - tri.p1;
                            Vector3 v2 = tri.p3 - tri.p1;
                            Double angle = v1.GetAngleTo(v2);

                            // Angle form: third, half, the two sides from p1, the sine of their
                            // angle formatted by unitA, then the height.
                            valueString.AppendFormat(Resources.FORMULA_CONE_VOL_ANGLE_STYLE, settings.Third, settings.Multiply, settings.Half, unit.FormatValue(v1.Length, false), unit.FormatValue(v2.Length, false), settings.Sin, unitA.FormatValue(angle, false), unit.FormatValue(height, false));
                        }
                        else
                        {
                            Vector3 v1;
                            Vector3 v2;
                            switch (rightAngleIndex)
                            {
                                case 1:
                                    {
                                        v1 = tri.p2 - tri.p1;
                                        v2 = tri.p3 - tri.p1;
                                    }
                                    break;
                                case 2:
                                    {
                                        v1 = tri.p1 - tri.p2;
                                        v2 = tri.p3 - tri.p2;
                                    }
                                    break;
                                case 3:
                                    {
                                        v1 = tri.p1 - tri.p3;
                                        v2 = tri.p2 - tri.p3;
                                    }
                                    break;
                                default:
                                    v1 = tri.p2 - tri.p1;
                                    v2 = tri.p3 - tri.p1;
                                    break;
                            }

                            // Length form: third, half, the two sides meeting at the vertex chosen
                            // by the index, then the height.
                            valueString.AppendFormat(Resources.FORMULA_CONE_VOL_LENGTH_STYLE, settings.Third, settings.Multiply, settings.Half, unit.FormatValue(v1.Length, false), unit.FormatValue(v2.Length, false), unit.FormatValue(height, false));
                        }
                    }
                    else
                    {
                        Logging.Log(
                                    this,
                                    Resources.FORMSTAMP_LOG_TITLE,
                                    Resources.FORMSTAMP_LOG_UNREACHBLE_CONE_VOLFORM,
                                    LoggingType.Error);

                        // Same skip as for the other shapes: no term and no add symbol.
                        continue;
                    }

                    #endregion
                }

                // Add string + between solids
                if ((termStart > 0) && (valueString.Length > termStart))
                {
                    //closure
                    valueString.Insert(termStart, String.Format(Resources.FORMULA_ADD, settings.Add));
                }
            }

            // Parts whose face count matches none of the cases above give no term and no add
            // symbol.
            m_formula = valueString.ToString();
        }

        #endregion
    }

    #endregion
}
