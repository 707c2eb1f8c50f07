using System;
using System.Globalization;
using System.Text;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Affine 4x3 transformation matrix, m[row, column], applied to row vectors (p' = p M): rows
  /// 0..2 are the images of the axes (rotation/scale part), row 3 holds the translation.
  /// A * B is the transformation that applies A first and B after it.
  /// </summary>
  [Serializable]
  public class Matrix34 : ICloneable, ICopyable<Matrix34>
  {
    #region FIELDS

    readonly double[,] m = new double[4, 3];

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// Identity matrix.
    /// </summary>
    public Matrix34()
    {
      m[0, 0] = m[1, 1] = m[2, 2] = 1.0;
    }

    public Matrix34(Matrix34 matrix)
    {
      Array.Copy(matrix.m, m, 12);
    }

    /// <summary>
    /// The affine part of a 4x4 matrix.
    /// </summary>
    public Matrix34(Matrix4 matrix)
    {
      for (int r = 0; r < 4; r++)
        for (int c = 0; c < 3; c++)
          m[r, c] = matrix[r, c];
    }

    /// <summary>
    /// Frame with the given axes (rows) and origin.
    /// </summary>
    public Matrix34(Vector3 xAxis, Vector3 yAxis, Vector3 zAxis, Vector3 origin)
    {
      SetRow(0, xAxis);
      SetRow(1, yAxis);
      SetRow(2, zAxis);
      SetRow(3, origin);
    }

    /// <summary>
    /// Matrix of the twelve values in index order (see this[int]): x axis, y axis, z axis, origin.
    /// </summary>
    public Matrix34(double x0, double x1, double x2, double y0, double y1, double y2,
      double z0, double z1, double z2, double o0, double o1, double o2)
      : this(new Vector3(x0, x1, x2), new Vector3(y0, y1, y2), new Vector3(z0, z1, z2), new Vector3(o0, o1, o2))
    {
    }

    /// <summary>
    /// Local frame of p1-p2 (see FromTwoPoints), or its inverse when inverse is set.
    /// </summary>
    public Matrix34(Vector3 p1, Vector3 p2, bool inverse)
      : this(inverse ? FromTwoPointsInvers(p1, p2) : FromTwoPoints(p1, p2))
    {
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public double this[int row, int column]
    {
      get { return m[row, column]; }
      set { m[row, column] = value; }
    }

    /// <summary>
    /// Value at the index of the row by row order: 0..2 x axis, 3..5 y axis, 6..8 z axis,
    /// 9..11 origin.
    /// </summary>
    public double this[int index]
    {
      get { return m[index / 3, index % 3]; }
      set { m[index / 3, index % 3] = value; }
    }

    /// <summary>
    /// New identity matrix.
    /// </summary>
    public static Matrix34 identityMatrix
    {
      get { return new Matrix34(); }
    }

    /// <summary>
    /// Translation part, the image of the zero point.
    /// </summary>
    public Vector3 Origin
    {
      get { return GetRow(3); }
      set { SetRow(3, value); }
    }

    public Vector3 XAxis { get { return GetRow(0); } }
    public Vector3 YAxis { get { return GetRow(1); } }
    public Vector3 ZAxis { get { return GetRow(2); } }


    public bool IsIdentity
    {
      get { return new Matrix4(this).IsIdentity; }
    }

    #endregion // PROPERTIES

    #region METHODS

    Vector3 GetRow(int r)
    {
      return new Vector3(m[r, 0], m[r, 1], m[r, 2]);
    }

    void SetRow(int r, Vector3 v)
    {
      m[r, 0] = v.x;
      m[r, 1] = v.y;
      m[r, 2] = v.z;
    }

    public virtual object Clone()
    {
      return new Matrix34(this);
    }

    public void CopyValuesTo(Matrix34 destination)
    {
      Array.Copy(m, destination.m, 12);
    }

    public void CopyValuesFrom(Matrix34 source)
    {
      Array.Copy(source.m, m, 12);
    }

    /// <summary>
    /// Inverts this matrix in place.
    /// </summary>
    public void Invert()
    {
      Matrix34 inv = Invert(this);
      Array.Copy(inv.m, m, 12);
    }

    /// <summary>
    /// Transformed copy of the point.
    /// </summary>
    public Vector3 MultPoint(Vector3 p)
    {
      return MultPoint(p.x, p.y, p.z);
    }

    public Vector3 MultPoint(double x, double y, double z)
    {
      return new Vector3(
        x * m[0, 0] + y * m[1, 0] + z * m[2, 0] + m[3, 0],
        x * m[0, 1] + y * m[1, 1] + z * m[2, 1] + m[3, 1],
        x * m[0, 2] + y * m[1, 2] + z * m[2, 2] + m[3, 2]);
    }

    /// <summary>
    /// Transformed copy of the direction (no translation).
    /// </summary>
    public Vector3 MultVector(Vector3 v)
    {
      return new Vector3(
        v.x * m[0, 0] + v.y * m[1, 0] + v.z * m[2, 0],
        v.x * m[0, 1] + v.y * m[1, 1] + v.z * m[2, 1],
        v.x * m[0, 2] + v.y * m[1, 2] + v.z * m[2, 2]);
    }

    /// <summary>
    /// Transformed normal (inverse transposed), unit length.
    /// </summary>
    public Vector3 MultNormal(Vector3 n)
    {
      return new Matrix4(this).MultNormal(n);
    }

    /// <summary>
    /// Appends a translation.
    /// </summary>
    public void Translate(double dx, double dy, double dz)
    {
      m[3, 0] += dx;
      m[3, 1] += dy;
      m[3, 2] += dz;
    }

    public void Translate(Vector3 translation)
    {
      this.Translate(translation.x, translation.y, translation.z);
    }

    /// <summary>
    /// Inverted copy.
    /// </summary>
    public Matrix34 Inverse()
    {
      return Invert(this);
    }

    /// <summary>
    /// The direction transformed by the rotation/scale part, not normalized.
    /// </summary>
    public Vector3 MultNormalNotNormalize(Vector3 v)
    {
      return MultVector(v);
    }

    /// <summary>
    /// x and y of the transformed point (texture coordinates of a point in a local frame).
    /// </summary>
    public Vector2 MultPointUV(double x, double y, double z)
    {
      Vector3 p = MultPoint(x, y, z);
      return new Vector2(p.x, p.y);
    }

    public Vector2 MultPointUV(Vector3 point)
    {
      return MultPointUV(point.x, point.y, point.z);
    }

    /// <summary>
    /// The point at x on the local x axis.
    /// </summary>
    public Vector3 MultPointX(double x)
    {
      return MultPoint(x, 0.0, 0.0);
    }

    public Matrix4 ToMatrix4()
    {
      return new Matrix4(this);
    }

    public override string ToString()
    {
      StringBuilder sb = new StringBuilder();
      for (int r = 0; r < 4; r++)
        sb.AppendFormat(CultureInfo.InvariantCulture, "[{0} {1} {2}]", m[r, 0], m[r, 1], m[r, 2]);
      return sb.ToString();
    }

    #endregion // METHODS

    #region STATIC METHODS

    public static Matrix34 Translation(double dx, double dy, double dz)
    {
      Matrix34 r = new Matrix34();
      r.m[3, 0] = dx;
      r.m[3, 1] = dy;
      r.m[3, 2] = dz;
      return r;
    }

    public static Matrix34 Translation(Vector3 translation)
    {
      return Translation(translation.x, translation.y, translation.z);
    }

    public static Matrix34 Scaling(double sx, double sy, double sz)
    {
      Matrix34 r = new Matrix34();
      r.m[0, 0] = sx;
      r.m[1, 1] = sy;
      r.m[2, 2] = sz;
      return r;
    }

    public static Matrix34 RotationX(double angle)
    {
      return new Matrix34(Matrix4.RotationX(angle));
    }

    public static Matrix34 RotationY(double angle)
    {
      return new Matrix34(Matrix4.RotationY(angle));
    }

    public static Matrix34 RotationZ(double angle)
    {
      return new Matrix34(Matrix4.RotationZ(angle));
    }

    /// <summary>
    /// Rotation around the x axis given by the cosine and sine of its angle.
    /// </summary>
    public static Matrix34 RotationX(double cos, double sin)
    {
      return new Matrix34(Matrix4.RotationX(cos, sin));
    }

    public static Matrix34 RotationY(double cos, double sin)
    {
      return new Matrix34(Matrix4.RotationY(cos, sin));
    }

    public static Matrix34 RotationZ(double cos, double sin)
    {
      return new Matrix34(Matrix4.RotationZ(cos, sin));
    }

    /// <summary>
    /// Local frame with its origin at p1 and its x axis pointing to p2. The y axis stays
    /// horizontal (z x x), the z axis completes a right-handed frame; for a vertical p1-p2 the
    /// y axis is the world y axis.
    /// </summary>
    public static Matrix34 FromTwoPoints(Vector3 p1, Vector3 p2)
    {
      Vector3 xAxis = Vector3.Normalize(p2 - p1);
      Vector3 yAxis = Vector3.unitZ.CrossProduct(xAxis);
      if (yAxis.Length < Util.Epsilon8)
        yAxis = Vector3.unitY;
      else
        yAxis.Normalize();
      Vector3 zAxis = xAxis.CrossProduct(yAxis);
      zAxis.Normalize();
      return new Matrix34(xAxis, yAxis, zAxis, p1);
    }

    /// <summary>
    /// Inverse of FromTwoPoints: maps world points into the local frame of p1-p2.
    /// </summary>
    public static Matrix34 FromTwoPointsInvers(Vector3 p1, Vector3 p2)
    {
      return Invert(FromTwoPoints(p1, p2));
    }

    /// <summary>
    /// Inverted copy; throws for a singular matrix.
    /// </summary>
    public static Matrix34 Invert(Matrix34 matrix)
    {
      return new Matrix34(Matrix4.Invert(new Matrix4(matrix)));
    }

    #endregion // STATIC METHODS

    #region OPERATORS

    /// <summary>
    /// Applies a first, then b.
    /// </summary>
    public static Matrix34 operator *(Matrix34 a, Matrix34 b)
    {
      return new Matrix34(new Matrix4(a) * new Matrix4(b));
    }

    /// <summary>
    /// Transformed copy of the point.
    /// </summary>
    public static Vector3 operator *(Matrix34 a, Vector3 p)
    {
      return a.MultPoint(p);
    }

    public static implicit operator Matrix4(Matrix34 matrix)
    {
      return matrix == null ? null : new Matrix4(matrix);
    }

    #endregion // OPERATORS
  }
}
