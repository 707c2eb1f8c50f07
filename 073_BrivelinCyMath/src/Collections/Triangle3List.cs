using System;
using System.Collections.Generic;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 3D triangles. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Triangle3List : List<Triangle3>, ICloneable
  {
    #region CONSTRUCTORS

    public Triangle3List()
    {
    }

    public Triangle3List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Triangle3List(IEnumerable<Triangle3> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Triangle3 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Triangle3List Copy()
    {
      Triangle3List list = new Triangle3List(this.Count);
      foreach (Triangle3 item in this)
        list.Add(item == null ? null : (Triangle3)item.Clone());
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    /// <summary>
    /// Finds pairs of right triangles that together form a rectangle (sharing their
    /// hypotenuse), takes them out of the list and returns the rectangles.
    /// </summary>
    public Rect3List ExtractRectangles()
    {
      Rect3List result = new Rect3List();
      for (int i = 0; i < this.Count; i++)
      {
        Vector3[] a = RightAngleFirst(this[i]);
        if (a == null)
          continue;
        for (int j = i + 1; j < this.Count; j++)
        {
          Vector3[] b = RightAngleFirst(this[j]);
          if (b == null)
            continue;
          bool sameHypotenuse = (a[1].NearEqual(b[1]) && a[2].NearEqual(b[2])) || (a[1].NearEqual(b[2]) && a[2].NearEqual(b[1]));
          // The right angle corners lie opposite each other: the diagonals share their middle.
          if (!sameHypotenuse || a[0].NearEqual(b[0]) || !(a[0] + b[0]).NearEqual(a[1] + a[2]))
            continue;

          Rect3 rect = new Rect3(a[0], 1.0, 1.0);
          rect.rightBottom.CopyValuesFrom(a[1]);
          rect.rightTop.CopyValuesFrom(b[0]);
          rect.leftTop.CopyValuesFrom(a[2]);
          result.Add(rect);
          this.RemoveAt(j);
          this.RemoveAt(i);
          i--;
          break;
        }
      }
      return result;
    }

    /// <summary>
    /// The corners with the right angle one first, null without a right angle.
    /// </summary>
    static Vector3[] RightAngleFirst(Triangle3 t)
    {
      switch (t.GetRightAnglePointIndex())
      {
        case 1: return new Vector3[] { t.p1, t.p2, t.p3 };
        case 2: return new Vector3[] { t.p2, t.p3, t.p1 };
        case 3: return new Vector3[] { t.p3, t.p1, t.p2 };
      }
      return null;
    }

    public void Transform(Matrix4 matrix)
    {
      foreach (Triangle3 t in this)
        t.Transform(matrix);
    }

    #endregion // METHODS
  }
}
