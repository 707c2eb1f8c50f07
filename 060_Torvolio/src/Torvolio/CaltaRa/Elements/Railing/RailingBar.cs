/*
 * Represents a bar of a railing that carries an angle on top of the shared sub-part data. Clone
 * builds a new bar through the copy constructor. CopyValuesTo runs the base copy first and then
 * hands off to the bar-specific overload only when the destination is a RailingBar.
 */
namespace Torvolio.CaltaRa.Elements.Railing
{
  using System;
  using System.Runtime.Serialization;
  using Torvolio.CyMath;
  using Torvolio.CyCore;
  using Torvolio.CyVisu.Public;
  using Torvolio.CyMath.Geo2D;
  using Torvolio.PrilaZo.Serialization;

  /// <summary>
  /// Class RailingBar.
  /// </summary>
  [Serializable]
  public class RailingBar : RailingSubPart, ICloneable
  {
    double angle;

    /// <summary>
    /// Deserialize object from stream
    /// </summary>
    private RailingBar (SerializationInfo info, StreamingContext ctxt) : base(info, ctxt)
    {
    }

    public RailingBar(RailingBar source) : base (source)
    {
    }

    /// <summary>
    /// Profiles are created from the railing's default bar width and height.
    /// </summary>
    public RailingBar(Vector3 size, Profile2 profile)
    {
      CreateDefaultProfiles(RailingSegment.DefaultBarWidth, RailingSegment.DefaultBarHeight);
    }

    /// <summary>
    /// Gets or sets the angle of the bar
    /// </summary>
    public double Angle
    {
      get { return angle; }
      set { angle = value; }
    }

    public object Clone()
    {
      return new RailingBar(this);
    }

    /// <summary>
    /// A destination of another sub-part type receives only the base values.
    /// </summary>
    public override void CopyValuesTo(RailingSubPart destination)
    {
      base.CopyValuesTo(destination);
      if (destination is RailingBar destinationRailingBar)
        CopyValuesTo(destinationRailingBar);
    }

    private void CopyValuesTo(RailingBar destination)
    {
    }
  }
}
