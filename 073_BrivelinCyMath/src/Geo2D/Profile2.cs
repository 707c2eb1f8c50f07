using System;

using Torvolio.PrilaZo;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// 2D cross section profile (of bars, frames, sweeps): an outline polygon and the origin point
  /// the profile is placed by. Hands out copies of the outline, optionally moved so that the
  /// origin lies at zero.
  /// </summary>
  [Serializable]
  public class Profile2 : IGeo2D, ICloneable, ICopyable<Profile2>
  {
    #region FIELDS

    /// <summary>
    /// The outline.
    /// </summary>
    public Poly2 profile;

    /// <summary>
    /// Placement point of the profile, in the outline's coordinates.
    /// </summary>
    public Vector2 origin;

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// Empty closed outline with its origin at zero.
    /// </summary>
    public Profile2()
    {
      this.profile = new Poly2();
      this.profile.Closed = true;
      this.origin = new Vector2();
    }

    /// <summary>
    /// Profile of a copy of the outline, origin at zero.
    /// </summary>
    public Profile2(Poly2 outline)
    {
      if (outline == null)
        throw new BaseArgumentNullException("outline");
      this.profile = new Poly2(outline);
      this.origin = new Vector2();
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Profile2(Profile2 profile)
    {
      if (profile == null)
        throw new BaseArgumentNullException("profile");
      this.profile = new Poly2(profile.profile);
      this.origin = new Vector2(profile.origin);
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    /// <summary>
    /// The outline's live point list.
    /// </summary>
    public Vector2List Points
    {
      get { return profile.Points; }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new Profile2(this);
    }

    public void CopyValuesTo(Profile2 destination)
    {
      if (destination == null)
        throw new BaseArgumentNullException("destination");
      if (destination == this)
        return;
      destination.profile = new Poly2(this.profile);
      destination.origin = new Vector2(this.origin);
    }

    public void CopyValuesFrom(Profile2 source)
    {
      if (source == null)
        throw new BaseArgumentNullException("source");
      source.CopyValuesTo(this);
    }

    public BBox2 GetBBox()
    {
      return profile.Points.GetBBox();
    }

    /// <summary>
    /// Copy of the outline; with relativeToOrigin it is moved so that the origin lies at zero.
    /// </summary>
    public Poly2 GetPoly2(bool relativeToOrigin)
    {
      Poly2 poly = new Poly2(profile);
      if (relativeToOrigin)
        poly.Translate(-origin.x, -origin.y);
      return poly;
    }

    /// <summary>
    /// Copy of the outline as it is.
    /// </summary>
    public Poly2 GetPoly2()
    {
      return this.GetPoly2(false);
    }

    /// <summary>
    /// Copy of the outline in the xy plane (z = 0), see GetPoly2(bool).
    /// </summary>
    public Poly3 GetPoly3(bool relativeToOrigin)
    {
      return new Poly3(this.GetPoly2(relativeToOrigin), 0.0);
    }

    /// <summary>
    /// Copy of the outline in the xy plane, turned to the given winding (other values keep it).
    /// </summary>
    public Poly3 GetPoly3(bool relativeToOrigin, Util.WindingRule winding)
    {
      Poly2 poly = this.GetPoly2(relativeToOrigin);
      if ((winding == Util.WindingRule.Clockwise || winding == Util.WindingRule.CounterClockwise)
          && poly.Closed && poly.PointCount > 2)
        poly.Winding = winding;
      return new Poly3(poly, 0.0);
    }

    /// <summary>
    /// Copy of the outline in the xy plane as it is.
    /// </summary>
    public Poly3 GetPoly3()
    {
      return this.GetPoly3(false);
    }

    /// <summary>
    /// Scales outline and origin.
    /// </summary>
    public void Scale(double sx, double sy)
    {
      profile.Scale(sx, sy);
      origin.Scale(sx, sy);
    }

    public void Scale(Vector2 factors)
    {
      this.Scale(factors.x, factors.y);
    }

    /// <summary>
    /// Moves outline and origin.
    /// </summary>
    public void Translate(double dx, double dy)
    {
      profile.Translate(dx, dy);
      origin.Translate(dx, dy);
    }

    public void Translate(Vector2 offset)
    {
      this.Translate(offset.x, offset.y);
    }

    /// <summary>
    /// Turns outline and origin around zero.
    /// </summary>
    public void Rotate(double angle)
    {
      profile.Rotate(angle);
      origin.Rotate(angle);
    }

    /// <summary>
    /// Turns outline and origin around the center.
    /// </summary>
    public void Rotate(Vector2 center, double angle)
    {
      profile.Rotate(center, angle);
      origin.Rotate(center, angle);
    }

    #endregion // METHODS
  }
}
