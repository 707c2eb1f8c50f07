using System;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// Circle in the plane through Center with the given Normal.
  /// </summary>
  [Serializable]
  public class Circle3 : Ellipse3
  {
    public Circle3(Vector3 center, double radius, Vector3 normal)
      : base(center, radius, radius, normal)
    {
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Circle3(Circle3 circle)
      : base(circle)
    {
    }

    public double Radius
    {
      get { return RadiusX; }
      set
      {
        RadiusX = value;
        RadiusY = value;
      }
    }

    [Flags]
    public enum UserValidationFlags
    {
      None = 0x0,
      VALIDATION_NORMAL_RADIUS = 0x1,
    }

    /// <summary>
    /// With VALIDATION_NORMAL_RADIUS: false (and the user told, if asked) when the circle has no radius or no normal.
    /// </summary>
    public bool UserValidation(UserValidationFlags flags, bool showUserMessage)
    {
      if ((flags & UserValidationFlags.VALIDATION_NORMAL_RADIUS) != 0
          && (Util.NearZero(Radius) || Normal == null || Util.NearZero(Normal.Length)))
      {
        if (showUserMessage)
        {
          System.Windows.Forms.MessageBox.Show(null, Torvolio.PrilaZo.ResourceHelper.GetString("UserMessage.ZeroPolyPointsDetected"),
            Torvolio.PrilaZo.ResourceHelper.GetString("UserMessage.TimeOut"), System.Windows.Forms.MessageBoxButtons.OK,
            System.Windows.Forms.MessageBoxIcon.Hand);
        }
        return false;
      }
      return true;
    }

    public override object Clone()
    {
      return new Circle3(this);
    }
  }
}
