using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyRoof
{
  public partial class CySplineInterPara3
  {
    /// <summary>
    /// Interpolating parametric cubic spline through the points (parameter: chord length),
    /// sampled at cntPoints evenly spaced parameters from the first to the last point. With
    /// withTangents set, left and right give the directions at the start and the end (their
    /// length is scaled to the chord length); otherwise the ends are natural (no bending).
    /// Fewer than two points give a copy of the points.
    /// </summary>
    public static Vector2List Create(int withTangents, Vector2 left, Vector2 right, int cntPoints, Vector2List Points)
    {
      Vector2List result = new Vector2List();
      int n = Points == null ? 0 : Points.Count;
      if (n < 2 || cntPoints < 2)
      {
        if (Points != null)
        {
          foreach (Vector2 p in Points)
          {
            result.Add(new Vector2(p));
          }
        }
        return result;
      }
      double[] t = new double[n];
      for (int i = 1; i < n; i++)
      {
        double dx = Points[i].x - Points[i - 1].x, dy = Points[i].y - Points[i - 1].y;
        t[i] = t[i - 1] + Math.Max(1E-12, Math.Sqrt(dx * dx + dy * dy));
      }
      double[] xs = new double[n], ys = new double[n];
      for (int i = 0; i < n; i++)
      {
        xs[i] = Points[i].x;
        ys[i] = Points[i].y;
      }
      bool clamped = withTangents != 0 && left != null && right != null;
      double[] mx = SecondDerivatives(t, xs, clamped, clamped ? Unit(left).x : 0.0, clamped ? Unit(right).x : 0.0);
      double[] my = SecondDerivatives(t, ys, clamped, clamped ? Unit(left).y : 0.0, clamped ? Unit(right).y : 0.0);
      for (int k = 0; k < cntPoints; k++)
      {
        double s = t[n - 1] * k / (cntPoints - 1);
        int i = 0;
        while (i < n - 2 && s > t[i + 1])
        {
          i++;
        }
        result.Add(new Vector2(Evaluate(t, xs, mx, i, s), Evaluate(t, ys, my, i, s)));
      }
      return result;
    }

    private static Vector2 Unit(Vector2 v)
    {
      double length = Math.Sqrt(v.x * v.x + v.y * v.y);
      return length > 0.0 ? new Vector2(v.x / length, v.y / length) : new Vector2(0.0, 0.0);
    }

    /// <summary>
    /// Second derivatives of the cubic spline through (t, y); clamped: first derivatives d0, dn at
    /// the ends (unit tangents, as the parameter is the arc length), else natural.
    /// </summary>
    private static double[] SecondDerivatives(double[] t, double[] y, bool clamped, double d0, double dn)
    {
      int n = t.Length;
      double[] a = new double[n], b = new double[n], c = new double[n], r = new double[n];
      for (int i = 1; i < n - 1; i++)
      {
        double h0 = t[i] - t[i - 1], h1 = t[i + 1] - t[i];
        a[i] = h0;
        b[i] = 2.0 * (h0 + h1);
        c[i] = h1;
        r[i] = 6.0 * ((y[i + 1] - y[i]) / h1 - (y[i] - y[i - 1]) / h0);
      }
      if (clamped)
      {
        double h0 = t[1] - t[0], hn = t[n - 1] - t[n - 2];
        b[0] = 2.0 * h0;
        c[0] = h0;
        r[0] = 6.0 * ((y[1] - y[0]) / h0 - d0);
        a[n - 1] = hn;
        b[n - 1] = 2.0 * hn;
        r[n - 1] = 6.0 * (dn - (y[n - 1] - y[n - 2]) / hn);
      }
      else
      {
        b[0] = 1.0;
        b[n - 1] = 1.0;
      }
      // Thomas algorithm
      for (int i = 1; i < n; i++)
      {
        double m = a[i] / b[i - 1];
        b[i] -= m * c[i - 1];
        r[i] -= m * r[i - 1];
      }
      double[] result = new double[n];
      result[n - 1] = r[n - 1] / b[n - 1];
      for (int i = n - 2; i >= 0; i--)
      {
        result[i] = (r[i] - c[i] * result[i + 1]) / b[i];
      }
      return result;
    }

    private static double Evaluate(double[] t, double[] y, double[] m, int i, double s)
    {
      double h = t[i + 1] - t[i];
      double u = (t[i + 1] - s) / h, v = (s - t[i]) / h;
      return u * y[i] + v * y[i + 1] + ((u * u * u - u) * m[i] + (v * v * v - v) * m[i + 1]) * h * h / 6.0;
    }
  }
}
