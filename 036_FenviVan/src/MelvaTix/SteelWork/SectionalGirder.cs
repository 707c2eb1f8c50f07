/*
 * Builds 2D cross-section outlines of steel and similar profiles from XML table entries, as
 * Poly2List objects holding one or two closed point loops. The public static methods look up an
 * entry by series and size through a shared table object. They then go through
 * CreateSectionalPolyEx, which picks a builder by series string and passes the rung count on as
 * the number of arc segments per rounded corner. Each builder reads dimensions from XML attributes
 * or an 'x'-separated size attribute, scales them by 0.001 and halves them so the section lies
 * around the origin; with zero segments the corners stay sharp. A failure inside a builder is
 * logged and gives null, and further static methods list the series, titles and sizes held in the
 * table.
 */
using System;
using System.Collections.Specialized;
using System.Windows.Forms;
using System.Xml;
using System.Xml.XPath;
using System.Globalization;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu;
using Torvolio.CySolid;

using FenviVan.MelvaTix.Elements.Beams;


namespace FenviVan.MelvaTix.SteelWork
{
  /// <summary>
  /// Summary description for SectionalGirder.
  /// </summary>
  public class SectionalGirder
  {
    /// <summary>
    /// Shared lookup object behind FindEntryEx, GetStructuralSteelSectionTable and both name
    /// listings; every static entry point reads from this one instance.
    /// </summary>
    private static o.ac mSteelTable = new o.ac();
    /// <summary>
    /// Single instance through which the static methods reach the instance builders and their nfi
    /// format; it is created with the class, so its constructor has already set the decimal
    /// separator.
    /// </summary>
    private static SectionalGirder mSectionalGirder = new SectionalGirder();
    /// <summary>
    /// Created by GetSteelGirderTypeList on its first call and reused after that.
    /// </summary>
    private static TypeList mSteelGirderTypeList = null;
    /// <summary>
    /// Number format used for every attribute parse; with '.' as the decimal separator, text such
    /// as 7.5 reads the same whatever separator the current culture uses.
    /// </summary>
    private NumberFormatInfo nfi = new NumberFormatInfo();


    public SectionalGirder()
    {
      nfi.NumberDecimalSeparator = ".";
    }


    /// <summary>
    /// Builds a fixed twelve-point outline with no input, traced clockwise from the top-left
    /// corner: 0.1 wide and 0.2 high, with 0.005 thick top and bottom bars and a 0.01 wide middle
    /// bar (s on each side of x = 0).
    /// </summary>
    private Poly2 Create_Tube()
    {
      double x = 0.050;
      double y = 0.100;
      double t = 0.005; // Wandstärke
      double s = 0.005;

      Poly2 poly = new Poly2();

      poly.Points.Add(new Vector2(-x, y));
      poly.Points.Add(new Vector2(x, y));
      poly.Points.Add(new Vector2(x, y - t));
      poly.Points.Add(new Vector2(s, y - t));
      poly.Points.Add(new Vector2(s, -y + t));
      poly.Points.Add(new Vector2(x, -y + t));
      poly.Points.Add(new Vector2(x, -y));
      poly.Points.Add(new Vector2(-x, -y));
      poly.Points.Add(new Vector2(-x, -y + t));
      poly.Points.Add(new Vector2(-s, -y + t));
      poly.Points.Add(new Vector2(-s, y - t));
      poly.Points.Add(new Vector2(-x, y - t));

      return poly;
    }


    public double GetDouble(XmlNode node, string attName)
    {
      try
      {
        XmlNode dblNode = node.SelectSingleNode("@" + attName);
        if (dblNode != null)
          return Convert.ToDouble(dblNode.Value, nfi);
        else
          return 0.0;
      }
      catch
      {
        return 0.0;
      }
    }


    /// <summary>
    /// Splits the attribute on sep and parses each piece with nfi, so size="100x10" with 'x' gives
    /// {100, 10}. A missing attribute, or any piece that fails to parse, such as the empty tail of
    /// "100x", makes the whole result null rather than a partial array.
    /// </summary>
    private double[] GetDoubleArr(XmlNode node, char sep, string attName)
    {
      try
      {
        XmlNode dblNode = node.SelectSingleNode("@" + attName);
        if (dblNode != null)
        {
          string[] vals = dblNode.Value.Split(new char[] { sep });
          double[] ds = new double[vals.Length];
          for (int i = 0; i < vals.Length; i++)
          {
            ds[i] = Convert.ToDouble(vals[i], nfi);
          }
          return ds;
        }
        return null;
      }
      catch
      {
        return null;
      }
    }


    private Poly2List I_IPE(XmlNode node, int segments)
    {
      try
      {
        Poly2 poly = new Poly2();
        Poly2List pl = new Poly2List();

        double B1 = GetDouble(node, "b") * 0.001;
        double HH1 = GetDouble(node, "h") * 0.001;
        double HH2 = GetDouble(node, "h1") * 0.001;
        double S1 = GetDouble(node, "s") * 0.001;
        double T = GetDouble(node, "t") * 0.001;
        double s = S1;
        double R = GetDouble(node, "r2") * 0.001;

        // H1 is half of h minus h1; only the sharp-corner branch uses it, where it puts the web
        // ends at y = ±(HH1 − H1 + s) once HH1 has been halved.
        double H1 = 0.5 * (HH1 - HH2);

        // Halving b, h and s turns them into distances from the centre lines, so every corner
        // below is a ± pair; s keeps the full web value copied before this step.
        B1 *= 0.5;
        HH1 *= 0.5;
        S1 *= 0.5;

        // w1 is the horizontal run between the two roundings, and together with the rise passed to
        // Atan2 it gives theta; the arcs below stop at π/2 − theta.
        double w1 = B1 - 0.5 * S1 - s - R;

        double theta = Util.Atan2(HH1 - 2.0 * R - 0.5 * HH2 - s, w1);

        double x1 = 0.5 * S1 + s;
        double y1 = -0.5 * HH2;

        double X1 = B1 - R;
        double Y1 = -HH1 + R;

        Vector2 p1 = new Vector2(-x1, y1);
        Vector2 p2 = new Vector2(x1, y1);
        Vector2 p3 = new Vector2(x1, -y1);
        Vector2 p4 = new Vector2(-x1, -y1);

        Vector2 c1 = new Vector2(-X1, Y1);
        Vector2 c2 = new Vector2(X1, Y1);
        Vector2 c3 = new Vector2(X1, -Y1);
        Vector2 c4 = new Vector2(-X1, -Y1);

        Vector2List SurfaceList = new Vector2List();
        Vector2List SurfaceList2 = new Vector2List();

        // Each list holds segments + 1 offsets sweeping from angle 0 to π/2 − theta, SurfaceList
        // at radius s and SurfaceList2 at radius R; x takes the cosine and y the sine, whatever
        // the variable names say. For segments = 4 the step is (π/2 − theta)/4.
        if (segments > 0)
        {
          double t;
          double theta2;
          int i;

          theta2 = 0.5 * Math.PI;
          theta2 -= theta;
          theta2 /= segments;

          t = 0.0;
          for (i = 0; i <= segments; i++)
          {
            double sn = Util.Cos(t);
            double cs = Util.Sin(t);

            SurfaceList.Add(new Vector2(s * sn, s * cs));
            SurfaceList2.Add(new Vector2(R * sn, R * cs));

            t += theta2;
          }
        }
        // Reversed loops and sign flips reuse the same two offset lists for the mirrored
        // roundings, and each reversed loop keeps its points in order along the outline.
        if (segments > 0)
        {
          poly.Points.Add(new Vector2(-B1, -HH1));
          poly.Points.Add(new Vector2(+B1, -HH1));

          foreach (Vector2 v in SurfaceList2)
            poly.Points.Add(new Vector2(c2.x + v.x, c2.y + v.y));

          for (int i = segments; i >= 0; i--)
            poly.Points.Add(new Vector2(p2.x - SurfaceList[i].x, p2.y - SurfaceList[i].y));

          foreach (Vector2 v in SurfaceList)
            poly.Points.Add(new Vector2(p3.x - v.x, p3.y + v.y));

          for (int i = segments; i >= 0; i--)
            poly.Points.Add(new Vector2(c3.x + SurfaceList2[i].x, c3.y - SurfaceList2[i].y));

          poly.Points.Add(new Vector2(+B1, +HH1));
          poly.Points.Add(new Vector2(-B1, +HH1));

          foreach (Vector2 v in SurfaceList2)
            poly.Points.Add(new Vector2(c4.x - v.x, c4.y - v.y));

          for (int i = segments; i >= 0; i--)
            poly.Points.Add(new Vector2(p4.x + SurfaceList[i].x, p4.y + SurfaceList[i].y));

          foreach (Vector2 v in SurfaceList)
            poly.Points.Add(new Vector2(p1.x + v.x, p1.y - v.y));

          foreach (Vector2 v in SurfaceList2)
            poly.Points.Add(new Vector2(c1.x - v.y, c1.y + v.x));
        }
        else
        {
          // Without segments the twelve points join flange tips and web ends by straight lines, so
          // R and s only move corner positions instead of rounding them.
          poly.Points.Add(new Vector2(-B1, -HH1));
          poly.Points.Add(new Vector2(+B1, -HH1));
          poly.Points.Add(new Vector2(+B1, -HH1 + R));
          poly.Points.Add(new Vector2(+S1, -HH1 + H1 - s));
          poly.Points.Add(new Vector2(+S1, +HH1 - H1 + s));
          poly.Points.Add(new Vector2(+B1, +HH1 - R));
          poly.Points.Add(new Vector2(+B1, +HH1));
          poly.Points.Add(new Vector2(-B1, +HH1));
          poly.Points.Add(new Vector2(-B1, +HH1 - R));
          poly.Points.Add(new Vector2(-S1, +HH1 - H1 + s));
          poly.Points.Add(new Vector2(-S1, -HH1 + H1 - s));
          poly.Points.Add(new Vector2(-B1, -HH1 + R));
        }
        pl.Add(poly);
        return pl;
      }
      catch (Exception e)
      {
        // Any exception is logged by its stack trace and turned into null, which
        // CreateSectionalPolyEx passes straight back to the caller.
        Logging.Log(null, e.StackTrace);
        return null;
      }
    }


    private Poly2List I_Wide(XmlNode node, int segments)
    {
      try
      {
        Poly2 poly = new Poly2();
        Poly2List pl = new Poly2List();

        double B1 = GetDouble(node, "b") * 0.001;
        double H1 = GetDouble(node, "h") * 0.001;
        double S1 = GetDouble(node, "s") * 0.001;
        double s = GetDouble(node, "t") * 0.001;
        double R = GetDouble(node, "r") * 0.001;


        B1 *= 0.5;
        H1 *= 0.5;
        S1 *= 0.5;

        int i;

        Vector2 q1 = new Vector2(S1 + R, -H1 + s + R);
        Vector2 q2 = new Vector2(S1 + R, H1 - s - R);
        Vector2 q3 = new Vector2(-S1 - R, H1 - s - R);
        Vector2 q4 = new Vector2(-S1 - R, -H1 + s + R);

        Vector2List TList = new Vector2List();

        // TList holds only interior arc points, for i = 1 to segments − 1, because each fillet's
        // two end points are added explicitly. segments = 4 gives three points at 22.5°, 45° and
        // 67.5°, and segments = 1 leaves the list empty, so each fillet becomes a straight
        // chamfer.
        if (segments > 0)
        {
          double theta;

          theta = 0.5 * Math.PI / segments;

          for (i = 1; i < segments; i++)
          {
            TList.Add(new Vector2(R * Util.Cos(theta * i), R * Util.Sin(theta * i)));
          }
        }

        poly.Points.Add(new Vector2(-B1, -H1));
        poly.Points.Add(new Vector2(+B1, -H1));
        poly.Points.Add(new Vector2(+B1, -H1 + s));

        if (segments > 0)
        {
          poly.Points.Add(new Vector2(S1 + R, -H1 + s));
          // Swapping and negating the offsets runs this fillet from the flange end point up to the
          // web end point, which matches the direction of the outline.
          foreach (Vector2 v in TList)
            poly.Points.Add(new Vector2(q1.x - v.y, q1.y - v.x));

          poly.Points.Add(new Vector2(+S1, -H1 + s + R));
          poly.Points.Add(new Vector2(+S1, H1 - s - R));


          foreach (Vector2 v in TList)
            poly.Points.Add(new Vector2(q2.x - v.x, q2.y + v.y));

          poly.Points.Add(new Vector2(+S1 + R, H1 - s));
        }
        else
        {
          // Without segments the web meets both flanges at sharp corners and r is not used.
          poly.Points.Add(new Vector2(+S1, -H1 + s));
          poly.Points.Add(new Vector2(+S1, +H1 - s));
        }

        poly.Points.Add(new Vector2(+B1, +H1 - s));
        poly.Points.Add(new Vector2(+B1, +H1));
        poly.Points.Add(new Vector2(-B1, +H1));
        poly.Points.Add(new Vector2(-B1, +H1 - s));

        if (segments > 0)
        {
          poly.Points.Add(new Vector2(-S1 - R, H1 - s));
          foreach (Vector2 v in TList)
            poly.Points.Add(new Vector2(q3.x + v.y, q3.y + v.x));

          poly.Points.Add(new Vector2(-S1, H1 - s - R));
          poly.Points.Add(new Vector2(-S1, -H1 + s + R));

          foreach (Vector2 v in TList)
            poly.Points.Add(new Vector2(q4.x + v.x, q4.y - v.y));

          poly.Points.Add(new Vector2(-S1 - R, -H1 + s));
        }
        else
        {
          poly.Points.Add(new Vector2(-S1, H1 - s));
          poly.Points.Add(new Vector2(-S1, -H1 + s));

        }
        poly.Points.Add(new Vector2(-B1, -H1 + s));

        pl.Add(poly);
        return pl;
      }
      catch (Exception e)
      {
        Logging.Log(null, e.StackTrace);
        return null;
      }
    }


    /// <summary>
    /// Builds a T outline from b, h, s, t and r: a web of width s standing on the bottom edge and a
    /// single flange of thickness t along the top. Fillets of radius R, centred at q1 and q2, join
    /// web and flange, and the outline is traced counterclockwise from the bottom-left of the web.
    /// </summary>
    private Poly2List I_Medium(XmlNode node, int segments)
    {
      try
      {
        Poly2 poly = new Poly2();
        Poly2List pl = new Poly2List();

        double B = GetDouble(node, "b") * 0.001;
        double H = GetDouble(node, "h") * 0.001;
        double S = GetDouble(node, "s") * 0.001;
        double T = GetDouble(node, "t") * 0.001;
        double R = GetDouble(node, "r") * 0.001;


        B *= 0.5;
        H *= 0.5;
        S *= 0.5;

        int i;

        Vector2 q1 = new Vector2(S + R, H - T - R);
        Vector2 q2 = new Vector2(-S - R, H - T - R);

        Vector2List QList = new Vector2List();

        // As in I_Wide, only interior arc points are precomputed, and the end points are added on
        // either side of each arc.
        if (segments > 0)
        {
          double theta;

          theta = 0.5 * Math.PI / segments;

          for (i = 1; i < segments; i++)
          {
            QList.Add(new Vector2(R * Util.Cos(theta * i), R * Util.Sin(theta * i)));
          }
        }

        // The outline starts at the web foot and has no bottom flange; its last point, (-S, H - T
        // - R) or (-S, H - T), closes back down the left web face.
        poly.Points.Add(new Vector2(-S, -H));
        poly.Points.Add(new Vector2(+S, -H));

        if (segments > 0)
        {
          poly.Points.Add(new Vector2(+S, H - T - R));
          foreach (Vector2 v in QList)
            poly.Points.Add(new Vector2(q1.x - v.x, q1.y + v.y));
          poly.Points.Add(new Vector2(+S + R, H - T));
        }
        else
        {
          poly.Points.Add(new Vector2(+S, H - T));
        }

        poly.Points.Add(new Vector2(+B, H - T));
        poly.Points.Add(new Vector2(+B, +H));
        poly.Points.Add(new Vector2(-B, +H));
        poly.Points.Add(new Vector2(-B, H - T));

        if (segments > 0)
        {
          poly.Points.Add(new Vector2(-S - R, H - T));
          foreach (Vector2 v in QList)
            poly.Points.Add(new Vector2(q2.x + v.y, q2.y + v.x));
          poly.Points.Add(new Vector2(-S, H - T - R));
        }
        else
        {
          poly.Points.Add(new Vector2(-S, H - T));
        }

        pl.Add(poly);
        return pl;
      }
      catch (Exception e)
      {
        Logging.Log(null, e.StackTrace);
        return null;
      }
    }


    /// <summary>
    /// W == Width
    /// </summary>
    private Poly2List U(XmlNode node, int segments)
    {
      // Builds a channel from b, h, h1, s, t and r2, with the web along the left side and both
      // flanges opening toward +x. t serves as s2, the radius where the flange inner faces meet
      // the web, and r2 as the radius at the flange tips, while the inner faces slope by alpha.
      try
      {
        Poly2 poly = new Poly2();
        Poly2List pl = new Poly2List();

        double scale = 0.001;

        double W = GetDouble(node, "b") * scale;
        double H = GetDouble(node, "h") * scale;
        double H1 = GetDouble(node, "h1") * scale;
        double S1 = GetDouble(node, "s") * scale;
        double T = GetDouble(node, "t") * scale;
        double s2 = T;
        double R = GetDouble(node, "r2") * scale;


        // alpha is the incline of the flange inner faces: a slope of 0.08 by default, or 0.05
        // above the width threshold below, where c also changes from half of b to half of b minus
        // s.
        double alpha = Util.Atan(0.08);

        double c = 0.5 * W;

        // The test runs before W is halved and uses 300.00001 × scale, so b = 300 keeps the 0.08
        // slope and only a larger b takes 0.05.
        if (W >= 300.00001 * scale)
        {
          alpha = Util.Atan(0.05);
          c = (W - S1) / 2;
        }

        /// Größen halbieren
        W *= 0.5;
        H *= 0.5;

        /// Inkl. Radien
        double x1 = -W + S1 + s2;
        double y1 = -0.5 * H1;

        double x3 = W - c;    /// Zentrum des Kreisbogens
        // (x3, y3) is the point on the sloped inner face lying c in from the tip, where the flange
        // is t thick. With b = 100, W is 0.05 after halving and c = 0.05, so x3 = 0 and the face
        // drops 0.05 × 0.08 = 0.004 from there to the tip.
        double y3 = -H + s2;

        /// Berechnung der Zentrumskoordinaten des großen Kreisbogens
        double x4 = W - R * Util.Cos(alpha);
        // x4 puts the tip rounding's centre R·cos(alpha) in from the tip, and y4 follows the slope
        // from x3 to x4 and then goes one radius lower.
        double y4 = y3 - R - (x4 - x3) * Util.Tan(alpha);

        Vector2 co1 = new Vector2(x1, y1);
        Vector2 co2 = new Vector2(x1, -y1);
        Vector2 co3 = new Vector2(x4, y4);
        Vector2 co4 = new Vector2(x4, -y4);

        // Both lists sweep from alpha to π/2 in equal steps, with segments + 1 offsets each:
        // radius s2 for the web-side roundings around co1 and co2, and radius R for the tip
        // roundings around co3 and co4.
        if (segments > 0)
        {
          Vector2List SurfaceList = new Vector2List();
          Vector2List SurfaceList2 = new Vector2List();

          double delta = 0.5 * Math.PI;   // 90 Grad

          delta -= alpha;

          delta /= segments;

          double new_alpha = alpha;

          for (int i = 0; i <= segments; i++)
          {
            double sn = Util.Cos(new_alpha);
            double cs = Util.Sin(new_alpha);

            SurfaceList.Add(new Vector2(s2 * sn, s2 * cs));
            SurfaceList2.Add(new Vector2(R * sn, R * cs));

            new_alpha += delta;
          }

          poly.Points.Add(new Vector2(-W, -H));
          poly.Points.Add(new Vector2(+W, -H));

          foreach (Vector2 t in SurfaceList2)
            poly.Points.Add(new Vector2(co3.x + t.x, co3.y + t.y));

          for (int i = segments; i >= 0; i--)
            poly.Points.Add(new Vector2(co1.x - SurfaceList[i].x, co1.y - SurfaceList[i].y));

          foreach (Vector2 t in SurfaceList)
            poly.Points.Add(new Vector2(co2.x - t.x, co2.y + t.y));

          for (int i = segments; i >= 0; i--)
            poly.Points.Add(new Vector2(co4.x + SurfaceList2[i].x, co4.y - SurfaceList2[i].y));

          poly.Points.Add(new Vector2(+W, +H));
          poly.Points.Add(new Vector2(-W, +H));
        }
        else
        {
          // Without segments each sloped face is a straight line from (x20, y20) at the tip to
          // (x21, y21) at the web face, mirrored for the top flange; r2 is not used in this
          // branch.
          double x20 = W;
          double y20 = y3 - c * Util.Tan(alpha);
          double x21 = -W + S1;
          double y21 = y3 + (W - S1) * Util.Tan(alpha);

          poly.Points.Add(new Vector2(-W, -H));
          poly.Points.Add(new Vector2(+W, -H));
          poly.Points.Add(new Vector2(x20, y20));
          poly.Points.Add(new Vector2(x21, y21));
          poly.Points.Add(new Vector2(x21, -y21));
          poly.Points.Add(new Vector2(x20, -y20));
          poly.Points.Add(new Vector2(W, H));
          poly.Points.Add(new Vector2(-W, H));
        }

        pl.Add(poly);
        return pl;
      }
      catch (Exception e)
      {
        Logging.Log(null, e.StackTrace);
        return null;
      }
    }


    /// <summary>
    /// Treats p1–p2 and p3–p4 as lines and reports whether Line2.IntersectLine finds a crossing,
    /// meaning any result other than eReturnNone. ss is allocated here and passed to IntersectLine,
    /// and callers read it as the crossing point.
    /// </summary>
    public static bool IntersectionV4(Vector2 p1, Vector2 p2, Vector2 p3, Vector2 p4, out Vector2 ss)
    {
      ss = new Vector2();

      Line2 lineA = new Line2(p1, p2);
      Line2 lineB = new Line2(p3, p4);
      if (lineA.IntersectLine(lineB, ss) != Line2.IntersectLineResult.eReturnNone)
      {
        return true;
      }
      return false;
    }


    /// <summary>
    /// Builds a T section with tapered web and flange from b, h, s, r1, r2 and r3, mirrored in x.
    /// The flange lies along the top and the web runs down to y = −H; r1 rounds the web-to-flange
    /// corner, r2 the flange tip and r3 the web foot.
    /// </summary>
    private Poly2List T(XmlNode node, int segments)
    {
      try
      {
        Poly2 poly = new Poly2();
        Poly2List pl = new Poly2List();

        double scale = 0.001;

        double W = GetDouble(node, "b") * scale;
        double H = GetDouble(node, "h") * scale;
        double H1 = GetDouble(node, "h1") * scale;
        double S = GetDouble(node, "s") * scale;
        double B1 = S;
        double R = GetDouble(node, "r1") * scale;
        double R1 = GetDouble(node, "r2") * scale;
        double R2 = GetDouble(node, "r3") * scale;

        int i;

        W *= 0.5;
        H *= 0.5;

        Vector2 intersectingPoint;

        // The web face passes through (S/2, 0) with direction (2, 100), so it moves out by 0.02
        // per unit of height. The flange underside passes through (W/2, H − s) with direction
        // (−100, −2), so the flange thickens toward the web.
        Vector2 vPoint1 = new Vector2(S * 0.5, 0.0);
        Vector2 vPoint2 = new Vector2(vPoint1.x + 2.0, vPoint1.y + 100.0);

        Vector2 vPoint3 = new Vector2(W / 2.0, H - B1);
        Vector2 vPoint4 = new Vector2(vPoint3.x - 100.0, vPoint3.y - 2.0);

        // Three crossings fix the outline: web face with flange underside, flange underside with
        // the vertical x = W at the tip, and web face with the bottom edge y = −H. If any pair
        // fails to cross, the method returns null without a polygon.
        if (!IntersectionV4(vPoint1, vPoint2, vPoint3, vPoint4, out intersectingPoint))
        {
          return null;
        }

        Vector2 vPoint5 = new Vector2(W, H);
        Vector2 vPoint6 = new Vector2(vPoint5.x, -H);

        Vector2 intersectingPoint2;
        if (!IntersectionV4(vPoint4, vPoint3, vPoint5, vPoint6, out intersectingPoint2))
        {
          return null;
        }

        Vector2 vPoint7 = new Vector2(0.0, -H);
        Vector2 vPoint8 = new Vector2(W, vPoint7.y);

        Vector2 intersectingPoint3;
        if (!IntersectionV4(vPoint1, vPoint2, vPoint8, vPoint7, out intersectingPoint3))
        {
          return null;
        }

        if (segments > 0)
        {
          // v is the unit flange direction and theta the 2% angle. len = R·tan(π/4 − theta), about
          // 0.96·R, is the step taken from each crossing point to place the rounding centres, and
          // the same formula is reused with r2 and r3 below.
          Vector2 v = new Vector2(100.0, 2.0);
          v.Normalize();
          double theta = Util.Atan(0.02);
          double theta2 = Math.PI * 0.5;
          double theta3 = theta2 - (2.0 * theta);

          theta3 /= 2.0;

          double len = R * Util.Tan(theta3);
          Vector2 vec2 = v * len;

          Vector2 vec1 = new Vector2(intersectingPoint.x - vec2.y, intersectingPoint.y - vec2.x);

          double xx = len * Util.Sin(theta);
          double yy = len * Util.Cos(theta);

          Vector2 c8 = new Vector2(-vec1.x - yy, vec1.y - xx);
          Vector2 c1 = new Vector2(vec1.x + yy, vec1.y - xx);

          len = R1 * Util.Tan(theta3);
          vec2 = v * len;

          xx = len * Util.Sin(theta);
          yy = len * Util.Cos(theta);

          Vector2 c2 = new Vector2(intersectingPoint2.x - vec2.x, intersectingPoint2.y - vec2.y);
          Vector2 c3 = new Vector2(-c2.x + xx, c2.y + yy);
          Vector2 c4 = new Vector2(c2.x - xx, c2.y + yy);

          len = R2 * Util.Tan(theta3);
          vec2 = v * len;

          xx = len * Util.Sin(theta);
          yy = len * Util.Cos(theta);


          Vector2 c6 = new Vector2(intersectingPoint3.x + vec2.y, intersectingPoint3.y + vec2.x);
          Vector2 c7 = new Vector2(-c6.x + yy, c6.y + xx);
          Vector2 c5 = new Vector2(c6.x - yy, c6.y + xx);

          theta2 = theta2 - theta;

          double theta4 = theta2 - theta;

          theta2 /= segments;
          theta4 /= segments;

          Vector2List SurfaceList = new Vector2List();
          Vector2List SurfaceList2 = new Vector2List();
          Vector2List SurfaceList3 = new Vector2List();


          // SurfaceList (r3) and SurfaceList3 (r2) sweep from 0 to π/2 − theta, while SurfaceList2
          // (r1) sweeps from theta to π/2 − theta; each holds segments + 1 offsets.
          for (i = 0; i <= segments; i++)
          {
            double sn = Util.Cos(theta2 * i);
            double cs = Util.Sin(theta2 * i);

            SurfaceList.Add(new Vector2(R2 * sn, R2 * cs));
            SurfaceList3.Add(new Vector2(R1 * sn, R1 * cs));
            SurfaceList2.Add(new Vector2(R * Util.Cos(theta4 * i + theta), R * Util.Sin(theta4 * i + theta)));
          }

          foreach (Vector2 ss in SurfaceList)
            poly.Points.Add(new Vector2(c5.x + ss.y, c5.y - ss.x));

          foreach (Vector2 ss in SurfaceList2)
            poly.Points.Add(new Vector2(c1.x - ss.x, c1.y + ss.y));

          // Counting down to 1 and then adding index 0 on the next line emits the offsets from
          // segments down to 0, so this arc runs in outline order; the same pattern recurs for c7.
          for (i = segments; i != 0; i--)
            poly.Points.Add(new Vector2(c4.x + SurfaceList3[i].x, c4.y - SurfaceList3[i].y));

          poly.Points.Add(new Vector2(c4.x + SurfaceList3[0].x, c4.y - SurfaceList3[0].y));

          poly.Points.Add(new Vector2(W, H));
          poly.Points.Add(new Vector2(-W, H));

          foreach (Vector2 ss in SurfaceList3)
            poly.Points.Add(new Vector2(c3.x - ss.x, c3.y - ss.y));

          foreach (Vector2 ss in SurfaceList2)
            poly.Points.Add(new Vector2(c8.x + ss.y, c8.y + ss.x));

          for (i = segments; i != 0; i--)
            poly.Points.Add(new Vector2(c7.x - SurfaceList[i].y, c7.y - SurfaceList[i].x));

          poly.Points.Add(new Vector2(c7.x - SurfaceList[0].y, c7.y - SurfaceList[0].x));
        }
        else
        {
          // The sharp outline has eight points: the right half from the web foot to the flange tip
          // and the top edge, then the same crossings with x negated.
          poly.Points.Add(new Vector2(intersectingPoint3.x, -H));
          poly.Points.Add(new Vector2(intersectingPoint.x, intersectingPoint.y));
          poly.Points.Add(new Vector2(intersectingPoint2.x, intersectingPoint2.y));
          poly.Points.Add(new Vector2(W, H));
          poly.Points.Add(new Vector2(-W, H));
          poly.Points.Add(new Vector2(-intersectingPoint2.x, intersectingPoint2.y));
          poly.Points.Add(new Vector2(-intersectingPoint.x, intersectingPoint.y));
          poly.Points.Add(new Vector2(-intersectingPoint3.x, intersectingPoint3.y));
        }
        pl.Add(poly);
        return pl;
      }
      catch (Exception e)
      {
        Logging.Log(null, e.StackTrace);
        return null;
      }
    }


    /// <summary>
    /// Builds a Z section from b, h, s, t and r2 with the web of width s centred on x = 0. The
    /// bottom flange runs right from the web's left face and the top flange runs left from its
    /// right face, so the outline is point-symmetric about the origin. Flange tips round with
    /// radius r2 and web-to-flange corners with radius t.
    /// </summary>
    private Poly2List Z_Profile(XmlNode node, int segments)
    {
      try
      {
        Poly2 poly = new Poly2();
        Poly2List pl = new Poly2List();

        double scale = 0.001;

        double W = GetDouble(node, "b") * scale;
        double H = GetDouble(node, "h") * scale;
        double H1 = GetDouble(node, "h1") * scale;
        double S1 = GetDouble(node, "s") * scale;
        double T = GetDouble(node, "t") * scale;
        double T2 = T;
        double R = GetDouble(node, "r2") * scale;
        double R2 = GetDouble(node, "r3") * scale;

        int i;

        // d is the web height outside h1. The web inner corner centres c3 and c4 sit one flange
        // thickness plus one fillet radius from the outer faces.
        double d = H - H1;
        // wd and td put the tip rounding centre one radius in from the flange end and one radius
        // below the flange's inner face; W is not halved because each flange spans the full b from
        // one web face.
        double wd = W - R;
        double td = T - R;

        H *= 0.5;
        S1 *= 0.5;

        if (segments > 0)
        {
          Vector2 c1 = new Vector2(-S1 + wd, -H + td);
          Vector2 c2 = new Vector2(S1 - wd, H - td);
          Vector2 c3 = new Vector2(S1 + T2, -H + T + T2);
          Vector2 c4 = new Vector2(-S1 - T2, H - T - T2);

          double theta = Math.PI * 0.5;
          theta /= segments;

          Vector2List SurfaceList = new Vector2List();
          Vector2List SurfaceList2 = new Vector2List();

          // Only interior arc points are stored, for i = 1 to segments − 1; the end points are
          // added around each loop.
          for (i = 1; i < segments; i++)
          {
            double sn = Util.Cos(theta * i);
            double cs = Util.Sin(theta * i);

            SurfaceList.Add(new Vector2(T2 * sn, T2 * cs));
            SurfaceList2.Add(new Vector2(R * sn, R * cs));
          }

          poly.Points.Add(new Vector2(-S1, -H));
          poly.Points.Add(new Vector2(-S1 + W, -H));
          poly.Points.Add(new Vector2(-S1 + W, -H + T - R));

          foreach (Vector2 v in SurfaceList2)
            poly.Points.Add(new Vector2(c1.x + v.x, c1.y + v.y));

          poly.Points.Add(new Vector2(-S1 + W - R, -H + T));
          poly.Points.Add(new Vector2(S1 + T2, -H + T));

          foreach (Vector2 v in SurfaceList)
            poly.Points.Add(new Vector2(c3.x - v.y, c3.y - v.x));

          poly.Points.Add(new Vector2(S1, -H + T + T2));
          poly.Points.Add(new Vector2(S1, H));
          poly.Points.Add(new Vector2(S1 - W, H));
          poly.Points.Add(new Vector2(S1 - W, H - T + R));

          foreach (Vector2 v in SurfaceList2)
            poly.Points.Add(new Vector2(c2.x - v.x, c2.y - v.y));

          poly.Points.Add(new Vector2(S1 - W + R, H - T));
          poly.Points.Add(new Vector2(-S1 - T2, H - T));

          foreach (Vector2 v in SurfaceList)
            poly.Points.Add(new Vector2(c4.x + v.y, c4.y + v.x));

          poly.Points.Add(new Vector2(-S1, H - T - T2));
        }
        else
        {
          // Without segments the eight points give sharp corners, and r2 is not used.
          poly.Points.Add(new Vector2(-S1, -H));
          poly.Points.Add(new Vector2(-S1 + W, -H));
          poly.Points.Add(new Vector2(-S1 + W, -H + T));
          poly.Points.Add(new Vector2(S1, -H + T));
          poly.Points.Add(new Vector2(S1, H));
          poly.Points.Add(new Vector2(S1 - W, H));
          poly.Points.Add(new Vector2(S1 - W, H - T));
          poly.Points.Add(new Vector2(-S1, H - T));
        }

        pl.Add(poly);
        return pl;
      }
      catch (Exception e)
      {
        Logging.Log(null, e.StackTrace);
        return null;
      }
    }


    /// <summary>
    /// Builds an angle section from the size attribute and r1 and r2. The bottom leg runs along y =
    /// −H and the vertical leg along x = −W, both H1 thick, with a root fillet of radius s1 and
    /// leg-tip roundings of radius s2.
    /// </summary>
    private Poly2List ULace(XmlNode node, int segments)
    {
      try
      {
        Poly2 poly = new Poly2();
        Poly2List pl = new Poly2List();

        double scale = 0.001;

        double W = 0.0;
        double H = 0.0;
        double H1 = 0.0;
        double s1 = 0.0;
        double s2 = 0.0;

        // A two-value size such as 100x10 means equal legs plus thickness, with the tip radius set
        // to half of r1; three values give height, width and thickness, with r2 as the tip radius.
        // A null result or a single value makes the indexing throw, which ends in the logged null
        // below.
        double[] vals = GetDoubleArr(node, 'x', "size");
        if (vals.Length == 2)
        {
          H = W = vals[0] * scale;
          H1 = vals[1] * scale;
          s1 = GetDouble(node, "r1") * scale;
          s2 = 0.5 * s1;
        }
        else
        {
          H = vals[0] * scale;
          W = vals[1] * scale;
          H1 = vals[2] * scale;
          s1 = GetDouble(node, "r1") * scale;
          s2 = GetDouble(node, "r2") * scale;
        }

        double h_s2 = H1 - s2;

        // a is the distance of the root fillet centre from both outer faces. Example: size 100x10
        // with r1 = 12 gives s1 = 0.012, s2 = 0.006, h_s2 = 0.004 and a = 0.022, and after halving
        // c2 = (−0.028, −0.028).
        double a = H1 + s1;
        int i;

        W *= 0.5;
        H *= 0.5;

        if (segments > 0)
        {
          double theta = Math.PI * 0.5;

          theta /= segments;

          // c1 and c3 round the leg tips: each sits s2 in from the tip end and s2 inside the leg's
          // inner face, so the tip keeps a straight end of length h_s2.
          Vector2 c1 = new Vector2(W - s2, -H + h_s2);
          Vector2 c3 = new Vector2(-W + h_s2, H - s2);
          Vector2 c2 = new Vector2(-W + a, -H + a);

          Vector2List SurfaceList = new Vector2List();
          Vector2List SurfaceList2 = new Vector2List();

          for (i = 1; i < segments; i++)
          {
            double cs = Util.Cos(theta * i);
            double sn = Util.Sin(theta * i);

            SurfaceList.Add(new Vector2(s1 * cs, s1 * sn));
            SurfaceList2.Add(new Vector2(s2 * cs, s2 * sn));
          }

          poly.Points.Add(new Vector2(-W, -H));
          poly.Points.Add(new Vector2(W, -H));
          poly.Points.Add(new Vector2(W, -H + h_s2));

          foreach (Vector2 v in SurfaceList2)
            poly.Points.Add(new Vector2(c1.x + v.x, c1.y + v.y));

          poly.Points.Add(new Vector2(W - s2, -H + H1));

          poly.Points.Add(new Vector2(-W + a, -H + H1));

          foreach (Vector2 v in SurfaceList)
            poly.Points.Add(new Vector2(c2.x - v.y, c2.y - v.x));

          poly.Points.Add(new Vector2(-W + H1, -H + a));
          poly.Points.Add(new Vector2(-W + H1, H - s2));

          foreach (Vector2 v in SurfaceList2)
            poly.Points.Add(new Vector2(c3.x + v.x, c3.y + v.y));

          poly.Points.Add(new Vector2(-W + h_s2, H));
          poly.Points.Add(new Vector2(-W, H));
        }
        else
        {
          poly.Points.Add(new Vector2(-W, -H));
          poly.Points.Add(new Vector2(W, -H));
          poly.Points.Add(new Vector2(W, -H + H1));
          poly.Points.Add(new Vector2(-W + H1, -H + H1));
          poly.Points.Add(new Vector2(-W + H1, H));
          poly.Points.Add(new Vector2(-W, H));
        }
        pl.Add(poly);
        return pl;
      }
      catch (Exception e)
      {
        Logging.Log(null, e.StackTrace);
        return null;
      }
    }


    /// <summary>
    /// Builds a round hollow section as two polygons from a size of the form DxS: the outer circle
    /// of diameter D and the inner circle. Both share the same vertex angles starting at 0, and the
    /// outer one is added first.
    /// </summary>
    private Poly2List Tube(XmlNode node, int segments)
    {
      try
      {
        Poly2 poly1 = new Poly2();
        Poly2 poly2 = new Poly2();
        Poly2List pl = new Poly2List();

        double[] vals = GetDoubleArr(node, 'x', "size");
        double D = vals[0] * 0.001;
        double S = vals[1] * 0.001;
        // D2 = D - 2S is used as the inner diameter, so the radius r2 used below is (D - 2S) / 2.
        double D2 = D - 2.0 * S;

        // Four points per segment around the full circle, but never fewer than three: segments = 0
        // gives a triangle, and segments = 8 gives 32 points spaced π/16 apart.
        int count = segments * 4;
        if (count < 3)
          count = 3;

        double delta = 2.0 * Math.PI / count;
        double alpha = 0.0;
        double r1 = D * 0.5;
        double r2 = D2 * 0.5;

        for (int i = 0; i < count; i++)
        {
          double cs = Util.Cos(alpha);
          double sn = Util.Sin(alpha);

          poly1.Points.Add(new Vector2(r1 * cs, r1 * sn));
          poly2.Points.Add(new Vector2(r2 * cs, r2 * sn));

          alpha += delta;
        }

        pl.Add(poly1);
        pl.Add(poly2);

        return pl;
      }
      catch (Exception e)
      {
        Logging.Log(null, e.StackTrace);
        return null;
      }
    }


    /// <summary>
    /// Builds a rectangular hollow section as an outer and an inner polygon. The size has two
    /// values (square side and wall D) or three (height, width, wall D), and the corner radii
    /// depend on the first letter of model and on D.
    /// </summary>
    private Poly2List WoodCappedProfile(string model, XmlNode node, int segments)
    {
      try
      {
        Poly2 poly1 = new Poly2();
        Poly2 poly2 = new Poly2();
        Poly2List pl = new Poly2List();

        double scale = 0.001;

        double W = 0.0;
        double H = 0.0;
        double D = 0.0;
        double T = 0.0;
        double T2 = 0.0;

        double[] vals = GetDoubleArr(node, 'x', "size");

        if (vals.Length == 2)
        {
          H = W = vals[0] * scale;
          D = vals[1] * scale;
        }
        else
        {
          H = vals[0] * scale;
          W = vals[1] * scale;
          D = vals[2] * scale;
        }

        // A model starting with 'w' uses an outer radius of 1.5·D and an inner one of 0.5·D; any
        // other model picks radii by bands of D. Every band keeps T − T2 = D, so both loops share
        // the corner centres and the wall stays D thick round the corners. Example: D = 0.008
        // gives T = 0.02 and T2 = 0.012.
        if (model[0] == 'w')
        {
          T = 1.5 * D;
          T2 = 0.5 * D;
        }
        else
        {
          // The small margin above 0.006 and 0.010 keeps a wall given as exactly 6 or 10 in the
          // lower band after the 0.001 scaling.
          if (D <= 0.006001)
          {
            T = 2.0 * D;
            T2 = D;
          }
          else if (D <= 0.010001)
          {
            T = 2.5 * D;
            T2 = 1.5 * D;
          }
          else
          {
            T = 3.0 * D;
            T2 = 2.0 * D;
          }
        }

        W *= 0.5;
        H *= 0.5;

        // Each loop is four quarter arcs of segments + 1 points, both ends included, so straight
        // sides join neighbouring arcs. A loop starts at the bottom of the bottom-right corner and
        // runs counterclockwise.
        if (segments > 0)
        {
          double theta = Math.PI * 0.5 / segments;

          Vector2 c1 = new Vector2(W - T, -H + T);
          Vector2 c2 = new Vector2(W - T, H - T);
          Vector2 c3 = new Vector2(-W + T, H - T);
          Vector2 c4 = new Vector2(-W + T, -H + T);

          Vector2List SurfaceList = new Vector2List();
          Vector2List SurfaceList2 = new Vector2List();

          for (int i = 0; i <= segments; i++)
          {
            double sn = Util.Cos(theta * i);
            double cs = Util.Sin(theta * i);

            SurfaceList.Add(new Vector2(T * sn, T * cs));
            SurfaceList2.Add(new Vector2(T2 * sn, T2 * cs));
          }

          foreach (Vector2 v in SurfaceList)
            poly1.Points.Add(new Vector2(c1.x + v.y, c1.y - v.x));

          foreach (Vector2 v in SurfaceList)
            poly1.Points.Add(new Vector2(c2.x + v.x, c2.y + v.y));

          foreach (Vector2 v in SurfaceList)
            poly1.Points.Add(new Vector2(c3.x - v.y, c3.y + v.x));

          foreach (Vector2 v in SurfaceList)
            poly1.Points.Add(new Vector2(c4.x - v.x, c4.y - v.y));

          foreach (Vector2 v in SurfaceList2)
            poly2.Points.Add(new Vector2(c1.x + v.y, c1.y - v.x));

          foreach (Vector2 v in SurfaceList2)
            poly2.Points.Add(new Vector2(c2.x + v.x, c2.y + v.y));

          foreach (Vector2 v in SurfaceList2)
            poly2.Points.Add(new Vector2(c3.x - v.y, c3.y + v.x));

          foreach (Vector2 v in SurfaceList2)
            poly2.Points.Add(new Vector2(c4.x - v.x, c4.y - v.y));
        }
        else
        {
          // Without segments both loops are plain rectangles, the inner one inset by D on every
          // side.
          poly1.Points.Add(new Vector2(-W, -H));
          poly1.Points.Add(new Vector2(+W, -H));
          poly1.Points.Add(new Vector2(+W, +H));
          poly1.Points.Add(new Vector2(-W, +H));

          W -= D;
          H -= D;

          poly2.Points.Add(new Vector2(-W, -H));
          poly2.Points.Add(new Vector2(+W, -H));
          poly2.Points.Add(new Vector2(+W, +H));
          poly2.Points.Add(new Vector2(-W, +H));
        }

        pl.Add(poly1);
        pl.Add(poly2);

        return pl;
      }
      catch (Exception e)
      {
        Logging.Log(null, e.StackTrace);
        return null;
      }
    }


    /// <summary>
    /// Dispatches on the exact, case-sensitive series string and forwards cntRungs as the segment
    /// count. "I" alone goes to I_IPE, while "IPE" and its variants use the parallel-flange
    /// builder; an unlisted series gives null, as does any builder failure.
    /// </summary>
    private Poly2List CreateSectionalPolyEx(XmlNode xmlNode, string series, int cntRungs)
    {
      try
      {
        Poly2List pl = null;
        switch (series)
        {
          case "I":
            return I_IPE(xmlNode, cntRungs);
          case "IPEa":
          case "IPE":

          case "IPEo":
          case "IPEv":
          case "HEAA":
          case "HEA":
          case "HEB":
          case "HEM":
            return I_Wide(xmlNode, cntRungs);

          case "1/2 IPE":
          case "1/2 IPEo":
          case "1/2 HEA":
          case "1/2 HEB":
          case "1/2 HEM":
            return I_Medium(xmlNode, cntRungs);

          case "U":
            return U(xmlNode, cntRungs);
          case "T":
            return T(xmlNode, cntRungs);
          case "Z":
            return Z_Profile(xmlNode, cntRungs);
          case "GL":
          case "UGL":
            return ULace(xmlNode, cntRungs);
          case "HK":
            return Tube(xmlNode, cntRungs);

          case "wHQ":
          case "kHQ":
          case "wHR":
          case "kHR":
            return WoodCappedProfile(series, xmlNode, cntRungs);

          default:
            return pl;
        }
      }
      catch (Exception e)
      {
        Logging.Log(null, e.StackTrace);
        return null;
      }
    }


    private XmlNode FindEntryEx(string series, string size)
    {
      return mSteelTable.FindEntry(series, size);
    }


    /// <summary>
    /// Built on the first call with BaseSteelGirder as its only entry, and the same object is
    /// returned afterwards.
    /// </summary>
    public static TypeList GetSteelGirderTypeList()
    {
      if (mSteelGirderTypeList == null)
      {
        mSteelGirderTypeList = new TypeList();

        mSteelGirderTypeList.Add(typeof(BaseSteelGirder));
      }
      return mSteelGirderTypeList;
    }


    /// <summary>
    /// Looks up the entry and builds the outline in one step. If the lookup yields null, builders
    /// that read through GetDouble see 0.0 for every dimension, while those that parse size return
    /// null.
    /// </summary>
    public static Poly2List CreateSectionalPoly(string series, string size, int cntRungs)
    {
      return mSectionalGirder.CreateSectionalPolyEx(FindEntry(series, size), series, cntRungs);
    }


    /// <summary>
    /// Builds from a node the caller already holds; nothing checks that the series suits the node's
    /// attributes, so missing ones read as 0.0.
    /// </summary>
    public static Poly2List CreateSectionalPoly(XmlNode xmlNode, string series, int cntRungs)
    {
      return mSectionalGirder.CreateSectionalPolyEx(xmlNode, series, cntRungs);
    }


    public static XmlNode FindEntry(string series, string size)
    {
      return mSectionalGirder.FindEntryEx(series, size);
    }


    public static XmlDocument GetStructuralSteelSectionTable()
    {
      return mSteelTable.XmlTable;
    }


    /// <summary>
    /// Collects one series name and its title for each Table element under the root path, skipping
    /// tables whose series attribute is missing or empty. A missing title adds an empty string, so
    /// names and titles stay index-aligned, and on an exception whatever was collected so far is
    /// kept.
    /// </summary>
    public static void GetNamesOfAllStructuralSteelSection(out StringCollection names,
                                                           out StringCollection titles)
    {
      names = new StringCollection();
      titles = new StringCollection();

      try
      {
        string x_path;
        string series;

        x_path = "/Stuctural-Steel-Sections/Table";
        foreach (XmlNode node in mSteelTable.XmlTable.SelectNodes(x_path))
        {
          series = "";
          string title = "";

          XmlNode xNode;

          xNode = node.SelectSingleNode("@series");
          if (xNode != null) series = xNode.Value;

          xNode = node.SelectSingleNode("@title");
          if (xNode != null) title = xNode.Value;

          if (series.Length > 0)
          {
            names.Add(series);
            titles.Add(title);
          }
        }
      }
      catch (Exception e)
      {
        Logging.Log(null, e.StackTrace);
      }
    }


    /// <summary>
    /// Gathers the size attribute of every Type child in each Table whose series equals the
    /// argument, with null compared as the empty string. Several matching tables all contribute,
    /// Type entries without a size are skipped, and any exception yields null rather than an empty
    /// collection.
    /// </summary>
    public static StringCollection GetNamesOfAllStructuralSteelSection(string series)
    {
      try
      {
        StringCollection names = new StringCollection();
        string x_path;

        x_path = "/Stuctural-Steel-Sections/Table";
        foreach (XmlNode table in mSteelTable.XmlTable.SelectNodes(x_path))
        {
          XmlNode seriesNode = table.SelectSingleNode("@series");
          if (seriesNode == null || seriesNode.Value != (series ?? ""))
            continue;

          foreach (XmlNode node in table.SelectNodes("Type"))
          {
            XmlNode xNode = node.SelectSingleNode("@size");
            if (xNode != null)
              names.Add(xNode.Value);
          }
        }
        return names;
      }
      catch (Exception e)
      {
        Logging.Log(null, e.StackTrace);
        return null;
      }
    }
  }
}
