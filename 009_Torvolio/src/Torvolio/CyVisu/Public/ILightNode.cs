// ---------------------------------------------------------------------
// Interface for light scene node
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{

  using System;

  using Torvolio.CyMath;

  // @interface ILightNode
  public interface ILightNode : ISceneNode, ICloneable
  {

    /// <summary>
    /// A disabled light stays in the scene but does not light anything.
    /// </summary>
    bool Enabled
    {
      get;				// @fn bool Enabled { get; }
      set;				// @fn bool Enabled { set; }
    }

    Color4 LightColor
    {
      get;      			// @fn Color4 LightColor { get; }
      set;				// @fn Color4 LightColor { set; }
    }

    double Intensity
    {
      get;				// @fn double Intensity { get; }
      set;				// @fn double Intensity { set; }
    }

    /// <summary>
    /// The Has properties say which of the following values this kind of light uses.
    /// </summary>
    bool HasAmbient
    {
      get;				// @fn bool HasAmbient { get; }
    }

    double AmbientIntensity
    {
      get;      			// @fn double AmbientIntensity { get; }
      set;				// @fn double AmbientIntensity { set; }
    }

    bool HasPosition
    {
      get;				// @fn bool HasPosition { get; }
    }

    Vector3 Position
    {
      get;		      		// @fn Vector3 Position { get; }
      set;				// @fn Vector3 Position { set; }
    }

    bool HasDirection
    {
      get;				// @fn bool HasDirection { get; }
    }

    Vector3 Direction
    {
      get;      			// @fn Vector3 Direction { get; }
      set;				// @fn Vector3 Direction { set; }
    }

    /// <summary>
    /// Only spot lights have a cone; CutoffAngle sets its width and CutoffExponent how fast light
    /// falls off towards its edge.
    /// </summary>
    bool HasCone
    {
      get;				// @fn bool HasCone { get; }
    }

    double CutoffAngle
    {
      get;      			// @fn double CutoffAngle { get; }
      set;				// @fn double CutoffAngle { set; }
    }

    double CutoffExponent
    {
      get;			      	// @fn double CutoffExponent { get; }
      set;				// @fn double CutoffExponent { set; }
    }

    bool HasDistanceAttenuation
    {
      get;				// @fn bool HasDistanceAttenuation { get; }
    }

    /// <summary>
    /// With distance d the light is scaled by 1 / (constant + linear*d + quadratic*d*d); for
    /// example constant 1 and the others 0 gives no falloff.
    /// </summary>
    double ConstantAttenuation
    {
      get;		      		// @fn double ConstantAttenuation { get; }
      set;				// @fn double ConstantAttenuation { set; }
    }

    double LinearAttenuation
    {			      	        // @fn double LinearAttenuation { get; }
      get;			
      set;				// @fn double LinearAttenuation { set; }
    }

    double QuadraticAttenuation
    {			      	        // @fn double QuadraticAttenuation { get; }
      get;			
      set;				// @fn double QuadraticAttenuation { set; }
    }

    double Power
    {			      	        // @fn double Power { get; }
      get;			
      set;	      			// @fn double Power { set; }
    }

    bool CastsShadows
    {			      	        // @fn bool CastsShadows { get; }
      get;			
      set;	      			// @fn bool CastsShadows { set; }
    }

    /// <summary>
    /// Size of the light source, which smooth shadows need.
    /// </summary>
    double Radius
    {			      	        // @fn double Radius { get; }
      get;			
      set;				// @fn double Radius { set; }
    }

    /// <summary>
    /// More samples give softer shadows but render more slowly.
    /// </summary>
    int ShadowSamples
    {			      	        // @fn int ShadowSamples { get; }
      get;			
      set;	      			// @fn int ShadowSamples { set; }
    }

    bool CastsSmoothShadows
    {			      	        // @fn bool CastsSmoothShadows { get; }
      get;			
      set;	      			// @fn bool CastsSmoothShadows { set; }
    }

  }

}
