using System;
using System.Globalization;
using System.Text;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath
{
  /// <summary>
  /// 4x4 transformation matrix applied to row vectors (p' = p M): rows 0..2 are the images of
  /// the axes, row 3 holds the translation. this[row, column]; the values are kept row by row,
  /// which AsArray hands out (the order OpenGL takes). A * B applies A first and B after it.
  /// </summary>
  [Serializable]
  public class Matrix4 : ICloneable, ICopyable<Matrix4>
  {
    #region FIELDS

    readonly double[] a = new double[16];

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// Identity matrix.
    /// </summary>
    public Matrix4()
    {
      this[0, 0] = this[1, 1] = this[2, 2] = this[3, 3] = 1.0;
    }

    public Matrix4(Matrix4 matrix)
    {
      Array.Copy(matrix.a, a, 16);
    }

    /// <summary>
    /// Affine 4x3 matrix with the column (0, 0, 0, 1) added.
    /// </summary>
    public Matrix4(Matrix34 matrix)
    {
      for (int r = 0; r < 4; r++)
        for (int c = 0; c < 3; c++)
          this[r, c] = matrix[r, c];
      this[3, 3] = 1.0;
    }

    /// <summary>
    /// Matrix of 16 values given row by row (OpenGL order).
    /// </summary>
    public Matrix4(double[] values)
    {
      Array.Copy(values, a, 16);
    }

    /// <summary>
    /// Frame with the given axes (rows) and origin.
    /// </summary>
    public Matrix4(Vector3 xAxis, Vector3 yAxis, Vector3 zAxis, Vector3 origin)
    {
      SetRow(0, xAxis);
      SetRow(1, yAxis);
      SetRow(2, zAxis);
      SetRow(3, origin);
      this[3, 3] = 1.0;
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public double this[int row, int column]
    {
      get { return a[row * 4 + column]; }
      set { a[row * 4 + column] = value; }
    }

    /// <summary>
    /// Value at position index of AsArray (row by row).
    /// </summary>
    public double this[int index]
    {
      get { return a[index]; }
      set { a[index] = value; }
    }

    /// <summary>
    /// The live values, row by row (OpenGL order); writing into the array changes the
    /// matrix.
    /// </summary>
    public double[] AsArray
    {
      get { return a; }
    }

    /// <summary>
    /// New identity matrix.
    /// </summary>
    public static Matrix4 identityMatrix
    {
      get { return new Matrix4(); }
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
      get
      {
        for (int r = 0; r < 4; r++)
          for (int c = 0; c < 4; c++)
            if (!Util.NearZero(this[r, c] - (r == c ? 1.0 : 0.0), Util.Epsilon8))
              return false;
        return true;
      }
    }

    public double Determinant
    {
      get
      {
        double[,] w = this.ToArray2D();
        double det = 1.0;
        for (int i = 0; i < 4; i++)
        {
          int p = i;
          for (int r = i + 1; r < 4; r++)
            if (Math.Abs(w[r, i]) > Math.Abs(w[p, i]))
              p = r;
          if (w[p, i] == 0.0)
            return 0.0;
          if (p != i)
          {
            for (int c = 0; c < 4; c++)
            {
              double t = w[i, c]; w[i, c] = w[p, c]; w[p, c] = t;
            }
            det = -det;
          }
          det *= w[i, i];
          for (int r = i + 1; r < 4; r++)
          {
            double f = w[r, i] / w[i, i];
            for (int c = i; c < 4; c++)
              w[r, c] -= f * w[i, c];
          }
        }
        return det;
      }
    }

    #endregion // PROPERTIES

    #region METHODS

    Vector3 GetRow(int r)
    {
      return new Vector3(this[r, 0], this[r, 1], this[r, 2]);
    }

    void SetRow(int r, Vector3 v)
    {
      this[r, 0] = v.x;
      this[r, 1] = v.y;
      this[r, 2] = v.z;
    }

    double[,] ToArray2D()
    {
      double[,] w = new double[4, 4];
      for (int r = 0; r < 4; r++)
        for (int c = 0; c < 4; c++)
          w[r, c] = this[r, c];
      return w;
    }

    public virtual object Clone()
    {
      return new Matrix4(this);
    }

    public void CopyValuesTo(Matrix4 destination)
    {
      Array.Copy(a, destination.a, 16);
    }

    public void CopyValuesFrom(Matrix4 source)
    {
      Array.Copy(source.a, a, 16);
    }

    public void SetIdentity()
    {
      Array.Clear(a, 0, 16);
      this[0, 0] = this[1, 1] = this[2, 2] = this[3, 3] = 1.0;
    }

    /// <summary>
    /// Inverts this matrix in place.
    /// </summary>
    public void Invert()
    {
      Matrix4 inv = Invert(this);
      Array.Copy(inv.a, a, 16);
    }

    /// <summary>
    /// Transformed copy of the point.
    /// </summary>
    public Vector3 MultPoint(Vector3 p)
    {
      Vector3 r = new Vector3(p);
      r.Transform(this);
      return r;
    }

    public Vector3 MultPoint(double x, double y, double z)
    {
      Vector3 r = new Vector3(x, y, z);
      r.Transform(this);
      return r;
    }

    /// <summary>
    /// Transformed copy of the direction (no translation).
    /// </summary>
    public Vector3 MultVector(Vector3 v)
    {
      return new Vector3(
        v.x * this[0, 0] + v.y * this[1, 0] + v.z * this[2, 0],
        v.x * this[0, 1] + v.y * this[1, 1] + v.z * this[2, 1],
        v.x * this[0, 2] + v.y * this[1, 2] + v.z * this[2, 2]);
    }

    /// <summary>
    /// Transformed normal (inverse transposed), unit length.
    /// </summary>
    public Vector3 MultNormal(Vector3 n)
    {
      Matrix4 inv = Invert(this);
      Vector3 r = new Vector3(
        inv[0, 0] * n.x + inv[0, 1] * n.y + inv[0, 2] * n.z,
        inv[1, 0] * n.x + inv[1, 1] * n.y + inv[1, 2] * n.z,
        inv[2, 0] * n.x + inv[2, 1] * n.y + inv[2, 2] * n.z);
      r.Normalize();
      return r;
    }

    /// <summary>
    /// Appends a translation.
    /// </summary>
    public void Translate(double dx, double dy, double dz)
    {
      this[3, 0] += dx * this[3, 3];
      this[3, 1] += dy * this[3, 3];
      this[3, 2] += dz * this[3, 3];
    }

    public void Translate(Vector3 translation)
    {
      this.Translate(translation.x, translation.y, translation.z);
    }

    /// <summary>
    /// Appends the matrix: afterwards this applies itself first, then the given one.
    /// </summary>
    public void PostConcat(Matrix4 matrix)
    {
      Matrix4 r = this * matrix;
      Array.Copy(r.a, a, 16);
    }

    /// <summary>
    /// Prepends the matrix: afterwards this applies the given one first, then itself.
    /// </summary>
    public void PreConcat(Matrix4 matrix)
    {
      Matrix4 r = matrix * this;
      Array.Copy(r.a, a, 16);
    }

    /// <summary>
    /// Inverted copy.
    /// </summary>
    public Matrix4 Inverse()
    {
      return Invert(this);
    }

    /// <summary>
    /// Transposed copy.
    /// </summary>
    public Matrix4 Transposed()
    {
      Matrix4 r = new Matrix4();
      for (int i = 0; i < 4; i++)
        for (int j = 0; j < 4; j++)
          r[i, j] = this[j, i];
      return r;
    }

    /// <summary>
    /// The direction transformed by the rotation/scale part, not normalized.
    /// </summary>
    public Vector3 MultNormalNotNormalize(Vector3 v)
    {
      return MultVector(v);
    }

    /// <summary>
    /// Appends a translation (applied after this matrix).
    /// </summary>
    public void PostTranslate(Vector3 offset)
    {
      this.PostConcat(Translation(offset));
    }

    public void PostTranslate(double dx, double dy, double dz)
    {
      this.PostConcat(Translation(dx, dy, dz));
    }

    /// <summary>
    /// Prepends a translation (applied before this matrix).
    /// </summary>
    public void PreTranslate(Vector3 offset)
    {
      this.PreConcat(Translation(offset));
    }

    /// <summary>
    /// Appends a scaling (applied after this matrix).
    /// </summary>
    public void PostScale(double sx, double sy, double sz)
    {
      this.PostConcat(Scaling(sx, sy, sz));
    }

    void Init(Matrix4 matrix)
    {
      Array.Copy(matrix.a, a, 16);
    }

    public void InitIdentity()
    {
      this.SetIdentity();
    }

    public void InitTranslated(Vector3 offset)
    {
      Init(Translation(offset));
    }

    public void InitTranslated(double dx, double dy, double dz)
    {
      Init(Translation(dx, dy, dz));
    }

    public void InitScaled(double sx, double sy, double sz)
    {
      Init(Scaling(sx, sy, sz));
    }

    /// <summary>
    /// Rotation by angle (radians) around the axis through zero.
    /// </summary>
    public void InitAxisRotated(Vector3 axis, double angle)
    {
      Init(Rotation(axis, angle));
    }

    public void InitYRotated(double angle)
    {
      Init(RotationY(angle));
    }

    public void InitZRotated(double angle)
    {
      Init(RotationZ(angle));
    }

    /// <summary>
    /// Rotation by the angles around x, then y, then z (radians); the inverse of Decompose's
    /// rotation.
    /// </summary>
    public void InitRotated(double angleX, double angleY, double angleZ)
    {
      Init(RotationX(angleX) * RotationY(angleY) * RotationZ(angleZ));
    }

    /// <summary>
    /// Reflection at the plane through center with the given normal.
    /// </summary>
    public void InitMirrored(Vector3 center, Vector3 normal)
    {
      Init(Mirror(new Plane(normal, center)));
    }

    /// <summary>
    /// Frame with the given origin and axes (as rows).
    /// </summary>
    public void SetCoordinateSystem(Vector3 origin, Vector3 xAxis, Vector3 yAxis, Vector3 zAxis)
    {
      Init(new Matrix4(xAxis, yAxis, zAxis, origin));
    }

    /// <summary>
    /// The affine 4x3 part.
    /// </summary>
    public Matrix34 GetMatrix34()
    {
      return new Matrix34(this);
    }

    public Matrix34 ToMatrix34()
    {
      return new Matrix34(this);
    }

    public override string ToString()
    {
      StringBuilder sb = new StringBuilder();
      for (int r = 0; r < 4; r++)
        sb.AppendFormat(CultureInfo.InvariantCulture, "[{0} {1} {2} {3}]", this[r, 0], this[r, 1], this[r, 2], this[r, 3]);
      return sb.ToString();
    }

    #endregion // METHODS

    #region STATIC METHODS

    public static Matrix4 Translation(double dx, double dy, double dz)
    {
      Matrix4 r = new Matrix4();
      r[3, 0] = dx;
      r[3, 1] = dy;
      r[3, 2] = dz;
      return r;
    }

    public static Matrix4 Translation(Vector3 translation)
    {
      return Translation(translation.x, translation.y, translation.z);
    }

    public static Matrix4 Scaling(double sx, double sy, double sz)
    {
      Matrix4 r = new Matrix4();
      r[0, 0] = sx;
      r[1, 1] = sy;
      r[2, 2] = sz;
      return r;
    }

    public static Matrix4 Scaling(double s)
    {
      return Scaling(s, s, s);
    }

    public static Matrix4 RotationX(double angle)
    {
      return RotationX(Math.Cos(angle), Math.Sin(angle));
    }

    public static Matrix4 RotationY(double angle)
    {
      return RotationY(Math.Cos(angle), Math.Sin(angle));
    }

    public static Matrix4 RotationZ(double angle)
    {
      return RotationZ(Math.Cos(angle), Math.Sin(angle));
    }

    /// <summary>
    /// Rotation around the x axis given by the cosine and sine of its angle. Like all rotations
    /// here it turns clockwise looking down the axis: RotationZ maps x onto (cos, -sin, 0),
    /// RotationY(0, -1) maps z onto +x.
    /// </summary>
    public static Matrix4 RotationX(double cos, double sin)
    {
      Matrix4 r = new Matrix4();
      r[1, 1] = cos; r[1, 2] = -sin;
      r[2, 1] = sin; r[2, 2] = cos;
      return r;
    }

    public static Matrix4 RotationY(double cos, double sin)
    {
      Matrix4 r = new Matrix4();
      r[0, 0] = cos; r[0, 2] = sin;
      r[2, 0] = -sin; r[2, 2] = cos;
      return r;
    }

    public static Matrix4 RotationZ(double cos, double sin)
    {
      Matrix4 r = new Matrix4();
      r[0, 0] = cos; r[0, 1] = -sin;
      r[1, 0] = sin; r[1, 1] = cos;
      return r;
    }

    /// <summary>
    /// Rotation by angle around the axis through zero (clockwise looking down the axis).
    /// </summary>
    public static Matrix4 Rotation(Vector3 axis, double angle)
    {
      Vector3 k = Vector3.Normalize(axis);
      double s = Math.Sin(angle), c = Math.Cos(angle), t = 1.0 - c;
      Matrix4 r = new Matrix4();
      r[0, 0] = t * k.x * k.x + c;
      r[0, 1] = t * k.x * k.y - s * k.z;
      r[0, 2] = t * k.x * k.z + s * k.y;
      r[1, 0] = t * k.x * k.y + s * k.z;
      r[1, 1] = t * k.y * k.y + c;
      r[1, 2] = t * k.y * k.z - s * k.x;
      r[2, 0] = t * k.x * k.z - s * k.y;
      r[2, 1] = t * k.y * k.z + s * k.x;
      r[2, 2] = t * k.z * k.z + c;
      return r;
    }

    /// <summary>
    /// Rotation by angle around the axis through center.
    /// </summary>
    public static Matrix4 Rotation(Vector3 center, Vector3 axis, double angle)
    {
      return Translation(-center.x, -center.y, -center.z) * Rotation(axis, angle) * Translation(center);
    }

    /// <summary>
    /// Reflection at the plane.
    /// </summary>
    public static Matrix4 Mirror(Plane plane)
    {
      Vector3 n = Vector3.Normalize(plane.Normal);
      double d = plane.D;
      Matrix4 r = new Matrix4();
      r[0, 0] = 1.0 - 2.0 * n.x * n.x; r[0, 1] = -2.0 * n.x * n.y; r[0, 2] = -2.0 * n.x * n.z;
      r[1, 0] = -2.0 * n.y * n.x; r[1, 1] = 1.0 - 2.0 * n.y * n.y; r[1, 2] = -2.0 * n.y * n.z;
      r[2, 0] = -2.0 * n.z * n.x; r[2, 1] = -2.0 * n.z * n.y; r[2, 2] = 1.0 - 2.0 * n.z * n.z;
      r[3, 0] = 2.0 * d * n.x;
      r[3, 1] = 2.0 * d * n.y;
      r[3, 2] = 2.0 * d * n.z;
      return r;
    }

    /// <summary>
    /// Transformed copy of the point.
    /// </summary>
    public static Vector3 Multiply(Matrix4 matrix, Vector3 point)
    {
      return matrix.MultPoint(point);
    }

    /// <summary>
    /// Applies a first, then b.
    /// </summary>
    public static Matrix4 Multiply(Matrix4 a, Matrix4 b)
    {
      return a * b;
    }

    /// <summary>
    /// Inverted copy (Gauss-Jordan); throws for a singular matrix.
    /// </summary>
    public static Matrix4 Invert(Matrix4 matrix)
    {
      double[,] w = matrix.ToArray2D();
      Matrix4 inv = new Matrix4();
      double[,] b = new double[4, 4];
      for (int i = 0; i < 4; i++)
        b[i, i] = 1.0;
      for (int i = 0; i < 4; i++)
      {
        int p = i;
        for (int r = i + 1; r < 4; r++)
          if (Math.Abs(w[r, i]) > Math.Abs(w[p, i]))
            p = r;
        if (Math.Abs(w[p, i]) < 1E-300)
          throw new InvalidOperationException("Matrix is singular.");
        if (p != i)
          for (int c = 0; c < 4; c++)
          {
            double t = w[i, c]; w[i, c] = w[p, c]; w[p, c] = t;
            t = b[i, c]; b[i, c] = b[p, c]; b[p, c] = t;
          }
        double f = 1.0 / w[i, i];
        for (int c = 0; c < 4; c++)
        {
          w[i, c] *= f;
          b[i, c] *= f;
        }
        for (int r = 0; r < 4; r++)
        {
          if (r == i || w[r, i] == 0.0)
            continue;
          double g = w[r, i];
          for (int c = 0; c < 4; c++)
          {
            w[r, c] -= g * w[i, c];
            b[r, c] -= g * b[i, c];
          }
        }
      }
      for (int r = 0; r < 4; r++)
        for (int c = 0; c < 4; c++)
          inv[r, c] = b[r, c];
      return inv;
    }

    /// <summary>
    /// Splits an affine matrix into scale, translation, rotation angles (x, then y, then z,
    /// radians) and shear (xy, xz, yz). The given vectors get the values.
    /// </summary>
    public static void Decompose(Matrix4 matrix, Vector3 scale, Vector3 translation, Vector3 rotation, Vector3 shear)
    {
      Vector3 c0 = matrix.GetRow(0);
      Vector3 c1 = matrix.GetRow(1);
      Vector3 c2 = matrix.GetRow(2);

      // Gram-Schmidt: scale and shear out of the rows (the axes).
      double sx = c0.Length;
      if (sx > 0.0) c0 = c0 / sx;
      double shXY = c0.DotProduct(c1);
      c1 = c1 - c0 * shXY;
      double sy = c1.Length;
      if (sy > 0.0) { c1 = c1 / sy; shXY /= sy; }
      double shXZ = c0.DotProduct(c2);
      c2 = c2 - c0 * shXZ;
      double shYZ = c1.DotProduct(c2);
      c2 = c2 - c1 * shYZ;
      double sz = c2.Length;
      if (sz > 0.0) { c2 = c2 / sz; shXZ /= sz; shYZ /= sz; }

      // A mirrored frame: flip all so that the rotation stays proper.
      if (c0.DotProduct(c1.CrossProduct(c2)) < 0.0)
      {
        sx = -sx; sy = -sy; sz = -sz;
        c0 = -c0; c1 = -c1; c2 = -c2;
      }

      if (scale != null)
        scale.Set(sx, sy, sz);
      if (translation != null)
        translation.Set(matrix[3, 0], matrix[3, 1], matrix[3, 2]);
      if (shear != null)
        shear.Set(shXY, shXZ, shYZ);
      if (rotation != null)
      {
        // R = RotationX(rx) * RotationY(ry) * RotationZ(rz), rows c0, c1, c2.
        double ry = Math.Asin(Math.Max(-1.0, Math.Min(1.0, c0.z)));
        double rx, rz;
        if (Math.Abs(Math.Cos(ry)) > 1E-09)
        {
          rx = Math.Atan2(-c1.z, c2.z);
          rz = Math.Atan2(-c0.y, c0.x);
        }
        else
        {
          rx = Math.Atan2(c2.y, c1.y);
          rz = 0.0;
        }
        rotation.Set(rx, ry, rz);
      }
    }

    #endregion // STATIC METHODS

    #region OPERATORS

    /// <summary>
    /// Applies a first, then b.
    /// </summary>
    public static Matrix4 operator *(Matrix4 a, Matrix4 b)
    {
      Matrix4 r = new Matrix4();
      for (int i = 0; i < 4; i++)
        for (int j = 0; j < 4; j++)
        {
          double s = 0.0;
          for (int k = 0; k < 4; k++)
            s += a[i, k] * b[k, j];
          r[i, j] = s;
        }
      return r;
    }

    /// <summary>
    /// Transformed copy of the point.
    /// </summary>
    public static Vector3 operator *(Matrix4 a, Vector3 p)
    {
      return a.MultPoint(p);
    }

    #endregion // OPERATORS
  }
}
