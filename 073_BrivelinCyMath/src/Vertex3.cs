using System;
using System.Runtime.Serialization;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Mesh vertex: a 3D point with a texture coordinate and a normal.
  /// </summary>
  [Serializable]
  public class Vertex3 : Vector3, IComparable<Vertex3>
  {
    #region FIELDS

    Vector2 textureCoordinate;
    Vector3 normal;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Vertex3()
    {
      this.textureCoordinate = new Vector2();
      this.normal = new Vector3();
    }

    public Vertex3(double x, double y, double z, double u, double v, double nx, double ny, double nz)
      : base(x, y, z)
    {
      this.textureCoordinate = new Vector2(u, v);
      this.normal = new Vector3(nx, ny, nz);
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Vertex3(Vertex3 vertex)
      : base(vertex)
    {
      this.textureCoordinate = new Vector2(vertex.textureCoordinate);
      this.normal = new Vector3(vertex.normal);
    }

    protected Vertex3(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      this.textureCoordinate = (Vector2)info.GetValue("uv", typeof(Vector2));
      this.normal = (Vector3)info.GetValue("normal", typeof(Vector3));
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    /// <summary>
    /// The vertex itself as a point; setting copies the coordinates.
    /// </summary>
    public Vector3 Position
    {
      get { return this; }
      set { this.CopyValuesFrom(value); }
    }

    public Vector2 TextureCoordinate
    {
      get { return textureCoordinate; }
      set { textureCoordinate = value; }
    }

    public Vector3 Normal
    {
      get { return normal; }
      set { normal = value; }
    }

    #endregion // PROPERTIES

    #region METHODS

    /// <summary>
    /// Sets position, texture coordinate and normal.
    /// </summary>
    public void SetValues(double x, double y, double z, double u, double v, double nx, double ny, double nz)
    {
      this.SetValues(x, y, z);
      textureCoordinate.Set(u, v);
      normal.Set(nx, ny, nz);
    }

    public override object Clone()
    {
      return new Vertex3(this);
    }

    /// <summary>
    /// Orders vertices by x, the order in which the terrain's triangulation sweeps its points.
    /// </summary>
    public int CompareTo(Vertex3 other)
    {
      return x.CompareTo(other.x);
    }

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
      info.AddValue("uv", textureCoordinate);
      info.AddValue("normal", normal);
    }

    #endregion // METHODS
  }
}
