using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Placement of an object: a 4x4 matrix. Every extra move, scale, rotation or mirror is
  /// appended, that is, applied after the transformation built so far (PreScale is applied
  /// before it). Each change raises Changed and sets Dirty.
  /// </summary>
  [Serializable]
  public class Transform3D : ICloneable, ISerializable, ICopyable<Transform3D>
  {
    #region FIELDS

    Matrix4 matrix;

    [NonSerialized]
    bool dirty;

    #endregion // FIELDS

    #region EVENTS

    /// <summary>
    /// Raised after every change made through this object.
    /// </summary>
    [field: NonSerialized]
    public event EventHandler Changed;

    #endregion // EVENTS

    #region CONSTRUCTORS

    /// <summary>
    /// Identity transformation.
    /// </summary>
    public Transform3D()
    {
      this.matrix = new Matrix4();
    }

    public Transform3D(Matrix4 matrix)
    {
      if (matrix == null)
        throw new BaseArgumentNullException("matrix");
      this.matrix = new Matrix4(matrix);
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Transform3D(Transform3D transform)
    {
      if (transform == null)
        throw new BaseArgumentNullException("transform");
      this.matrix = new Matrix4(transform.matrix);
    }

    protected Transform3D(SerializationInfo info, StreamingContext context)
    {
      this.matrix = new Matrix4((double[])info.GetValue("matrix", typeof(double[])));
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    /// <summary>
    /// The transformation matrix (local to world). Setting copies the values.
    /// </summary>
    public Matrix4 Matrix
    {
      get { return matrix; }
      set
      {
        if (value == null)
          throw new BaseArgumentNullException("value");
        matrix.CopyValuesFrom(value);
        OnChanged();
      }
    }

    /// <summary>
    /// The inverse matrix (world to local), computed from the current matrix.
    /// </summary>
    public Matrix4 InverseMatrix
    {
      get { return Matrix4.Invert(matrix); }
    }

    /// <summary>
    /// Set by every change; users clear it once they have taken the change over.
    /// </summary>
    public bool Dirty
    {
      get { return dirty; }
      set { dirty = value; }
    }

    #endregion // PROPERTIES

    #region METHODS

    void OnChanged()
    {
      dirty = true;
      EventHandler handler = Changed;
      if (handler != null)
        handler(this, EventArgs.Empty);
    }

    void Append(Matrix4 m)
    {
      matrix.PostConcat(m);
      OnChanged();
    }

    public virtual object Clone()
    {
      return new Transform3D(this);
    }

    public void CopyValuesTo(Transform3D destination)
    {
      if (destination == null)
        throw new BaseArgumentNullException("destination");
      destination.Matrix = this.matrix;
    }

    public void CopyValuesFrom(Transform3D source)
    {
      if (source == null)
        throw new BaseArgumentNullException("source");
      this.Matrix = source.matrix;
    }

    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      info.AddValue("matrix", (double[])matrix.AsArray.Clone());
    }

    /// <summary>
    /// Back to the identity: no translation, scale or rotation.
    /// </summary>
    public void Reset()
    {
      matrix.SetIdentity();
      OnChanged();
    }

    /// <summary>
    /// The translation part.
    /// </summary>
    public Vector3 ExtractTranslate()
    {
      return matrix.Origin;
    }

    public void Move(Vector3 offset)
    {
      Append(Matrix4.Translation(offset));
    }

    public void Move(double dx, double dy, double dz)
    {
      Append(Matrix4.Translation(dx, dy, dz));
    }

    public void Move(Vector2 offset)
    {
      Append(Matrix4.Translation(offset.x, offset.y, 0.0));
    }

    public void Move(double dx, double dy)
    {
      Append(Matrix4.Translation(dx, dy, 0.0));
    }

    public void PostTranslate(Vector3 offset)
    {
      this.Move(offset);
    }

    /// <summary>
    /// Sets the translation part to the point.
    /// </summary>
    public void MoveTo(Vector3 point)
    {
      matrix.Origin = point;
      OnChanged();
    }

    public void MoveTo(double x, double y, double z)
    {
      this.MoveTo(new Vector3(x, y, z));
    }

    /// <summary>
    /// Sets x and y of the translation part; z stays.
    /// </summary>
    public void MoveTo(Vector2 point)
    {
      this.MoveTo(point.x, point.y);
    }

    public void MoveTo(double x, double y)
    {
      this.MoveTo(new Vector3(x, y, matrix.Origin.z));
    }

    /// <summary>
    /// Removes the translation part.
    /// </summary>
    public void ResetTranslate()
    {
      this.MoveTo(new Vector3());
    }

    public void PostConcat(Matrix4 m)
    {
      Append(m);
    }

    public void PreConcat(Matrix4 m)
    {
      matrix.PreConcat(m);
      OnChanged();
    }

    /// <summary>
    /// Appends the transformation of the matrix.
    /// </summary>
    public void Transform(Matrix4 m)
    {
      Append(m);
    }

    /// <summary>
    /// Appends the other transformation.
    /// </summary>
    public void Transform(Transform3D transform)
    {
      Append(transform.matrix);
    }

    /// <summary>
    /// Rotation around the world x axis (radians).
    /// </summary>
    public void RotateX(double angle)
    {
      Append(Matrix4.RotationX(angle));
    }

    public void RotateY(double angle)
    {
      Append(Matrix4.RotationY(angle));
    }

    public void RotateZ(double angle)
    {
      Append(Matrix4.RotationZ(angle));
    }

    /// <summary>
    /// Rotation around the z axis (radians).
    /// </summary>
    public void Rotate(double angle)
    {
      this.RotateZ(angle);
    }

    /// <summary>
    /// Rotation around x, then y, then z (radians).
    /// </summary>
    public void Rotate(double rx, double ry, double rz)
    {
      Append(Matrix4.RotationX(rx) * Matrix4.RotationY(ry) * Matrix4.RotationZ(rz));
    }

    public void Rotate(Vector3 angles)
    {
      this.Rotate(angles.x, angles.y, angles.z);
    }

    /// <summary>
    /// Rotation by angle around the axis through center.
    /// </summary>
    public void Rotate(Vector3 center, Vector3 axis, double angle)
    {
      Append(Matrix4.Rotation(center, axis, angle));
    }

    public void Scale(double sx, double sy)
    {
      Append(Matrix4.Scaling(sx, sy, 1.0));
    }

    public void Scale(double sx, double sy, double sz)
    {
      Append(Matrix4.Scaling(sx, sy, sz));
    }

    public void Scale(Vector3 factors)
    {
      Append(Matrix4.Scaling(factors.x, factors.y, factors.z));
    }

    public void Scale(Vector2 factors)
    {
      Append(Matrix4.Scaling(factors.x, factors.y, 1.0));
    }

    /// <summary>
    /// Scaling applied before the transformation built so far.
    /// </summary>
    public void PreScale(double sx, double sy, double sz)
    {
      this.PreConcat(Matrix4.Scaling(sx, sy, sz));
    }

    public void PreScale(double sx, double sy)
    {
      this.PreConcat(Matrix4.Scaling(sx, sy, 1.0));
    }

    public void PreScale(Vector3 factors)
    {
      this.PreConcat(Matrix4.Scaling(factors.x, factors.y, factors.z));
    }

    public void PreScale(Vector2 factors)
    {
      this.PreConcat(Matrix4.Scaling(factors.x, factors.y, 1.0));
    }

    /// <summary>
    /// Removes the scale; rotation and translation stay.
    /// </summary>
    public void ResetScale()
    {
      Vector3 s = new Vector3(), t = new Vector3(), r = new Vector3();
      Matrix4.Decompose(matrix, s, t, r, null);
      this.Compose(new Vector3(Math.Sign(s.x), Math.Sign(s.y), Math.Sign(s.z)), r, t);
    }

    /// <summary>
    /// Removes the rotation; scale and translation stay.
    /// </summary>
    public void ResetRotation()
    {
      Vector3 s = new Vector3(), t = new Vector3(), r = new Vector3();
      Matrix4.Decompose(matrix, s, t, r, null);
      this.Compose(s, new Vector3(), t);
    }

    void Compose(Vector3 scale, Vector3 rotation, Vector3 translation)
    {
      Matrix4 m = Matrix4.Scaling(scale.x, scale.y, scale.z)
        * Matrix4.RotationX(rotation.x) * Matrix4.RotationY(rotation.y) * Matrix4.RotationZ(rotation.z)
        * Matrix4.Translation(translation);
      this.Matrix = m;
    }

    /// <summary>
    /// Reflection at the plane.
    /// </summary>
    public void Mirror(Plane plane)
    {
      Append(Matrix4.Mirror(plane));
    }

    /// <summary>
    /// Reflection at the plane through center with the given normal.
    /// </summary>
    public void Mirror(Vector3 center, Vector3 normal)
    {
      Append(Matrix4.Mirror(new Plane(normal, center)));
    }

    /// <summary>
    /// True when all matrix values are near equal to the other transformation's.
    /// </summary>
    public bool NearEqual(Transform3D transform)
    {
      if (transform == null)
        return false;
      Matrix4 a = this.Matrix, b = transform.Matrix;
      for (int i = 0; i < 16; i++)
        if (!Util.NearEqual(a[i], b[i]))
          return false;
      return true;
    }

    public override string ToString()
    {
      return "Transform3D " + matrix;
    }

    #endregion // METHODS
  }
}
