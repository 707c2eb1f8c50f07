// ---------------------------------------------------------------------
// Interface for camera scene node
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{

  using System;
  using System.Runtime.InteropServices;

  using Torvolio.CyMath;

  // @interface ICameraNode
  [ ComVisible(true) ]
  [ InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("E3F94A1E-B32E-4739-B6F0-C06E1125D940") ]
  public interface ICameraNode : ISceneNode, ICloneable
  {

    /// <summary>
    /// Viewing angle used by the perspective projection.
    /// </summary>
    double FieldOfView
    {
      get;				// @fn double FieldOfView { get; }
      set;				// @fn double FieldOfView { set; }
    }

    /// <summary>
    /// Position, Target and Up are also readable and writable one axis at a time through the X, Y
    /// and Z properties.
    /// </summary>
    Vector3 Position
    {
      get;				// @fn Vector3 Position { get; }
      set;				// @fn Vector3 Position { set; }
    }

    /// <summary>
    /// Changes only one axis of Position, so the camera still looks at Target.
    /// </summary>
    double PositionX
    {
      get;				// @fn double PositionX { get; }
      set;				// @fn double PositionX { set; }
    }

    double PositionY
    {
      get;				// @fn double PositionY { get; }
      set;				// @fn double PositionY { set; }
    }

    double PositionZ
    {
      get;				// @fn double PositionZ { get; }
      set;				// @fn double PositionZ { set; }
    }

    /// <summary>
    /// Point the camera looks at; Direction points from Position towards this point.
    /// </summary>
    Vector3 Target
    {
      get;				// @fn Vector3 Target { get; }
      set;				// @fn Vector3 Target { set; }
    }

    double TargetX
    {
      get;				// @fn double TargetX { get; }
      set;				// @fn double TargetX { set; }
    }

    double TargetY
    {
      get;				// @fn double TargetY { get; }
      set;				// @fn double TargetY { set; }
    }

    double TargetZ
    {
      get;				// @fn double TargetZ { get; }
      set;				// @fn double TargetZ { set; }
    }

    /// <summary>
    /// Setting Direction and setting Target both change where the camera looks.
    /// </summary>
    Vector3 Direction
    {
      get;				// @fn Vector3 Direction { get; }
      set;				// @fn Vector3 Direction { set; }
    }

    /// <summary>
    /// Sets which way is up on screen, to fix the roll around the line of sight.
    /// </summary>
    Vector3 Up
    {
      get;				// @fn Vector3 Up { get; }
      set;				// @fn Vector3 Up { set; }
    }

    double UpX
    {
      get;				// @fn double UpX { get; }
      set;				// @fn double UpX { set; }
    }

    double UpY
    {
      get;				// @fn double UpY { get; }
      set;				// @fn double UpY { set; }
    }

    double UpZ
    {
      get;				// @fn double UpZ { get; }
      set;				// @fn double UpZ { set; }
    }

    /// <summary>
    /// Switches to parallel projection; ScaleF then sets the size of the view in place of
    /// FieldOfView.
    /// </summary>
    bool Ortho
    {
      get;				// @fn bool Ortho { get; }
      set;				// @fn bool Ortho { set; }
    }

    /// <summary>
    /// Phi and Psi are view angles; set both together through SetPhiPsi to avoid an in-between
    /// camera state.
    /// </summary>
    double Phi
    {
      get;				// @fn double Phi { get; }
      set;				// @fn double Phi { set; }
    }

    double Psi
    {
      get;				// @fn double Psi { get; }
      set;				// @fn double Psi { set; }
    }

    /// <summary>
    /// Scale of the view for parallel projection.
    /// </summary>
    double ScaleF
    {
      get;				// @fn double ScaleF { get; }
      set;				// @fn double ScaleF { set; }
    }

    /// <summary>
    /// Sets both angles in one call, so no in-between view exists between the two values.
    /// </summary>
    void SetPhiPsi(double newPhi, double newPsi);
    					// @fn void SetPhiPsi(double newPhi, double newPsi);

    void MoveTo(double posX, double posY, double posZ);
    					// @fn void MoveTo(double posX, double posY, double posZ);

  }

}
