// ---------------------------------------------------------------------
// Public interface to intermediate render for image generation
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using System.Drawing;
  using System.Threading;

  using Torvolio.CyMath;
  using Torvolio.Preview;

  // @interface IRendererImage
  public interface IRendererImage : IRenderer
  {
  
    /// <summary>
    /// Off-screen image renderer that adds quality settings and abortable rendering to IRenderer.
    /// </summary>
    AntialiasMode AAMode
    {
      get;
      set;				// @fn AntialiasMode AAMode { get; set; }
    }

    /// <summary>
    /// Bitmap that holds the rendered result.
    /// </summary>
    Bitmap Target
    {
      get;				// @fn Bitmap Target { get; }
    }

    /// <summary>
    /// Ambient occlusion settings, which only apply when AmbientOcclusion is on.
    /// </summary>
    bool AmbientOcclusion
    {
      get;
      set;				// @fn bool AmbientOcclusion { get; set; }
    }
					// ambient occlusion effect switched on
    double AmbientOcclusionIntensity
    {
      get;
      set;				// @fn double AmbientOcclusionIntensity { get; set; }
    }
					// intensity of ambient occlusion effect
    bool AmbientOcclusionShadowing
    {
      get;
      set;				// @fn bool AmbientOcclusionShadowing { get; set; }
    }
					// enable shadowing in ambient occlusion
    double AmbientOcclusionDistance
    {
      get;
      set;				// @fn double AmbientOcclusionDistance { get; set; }
    }
					// ambient occlusion distance to other objects

    int AmbientOcclusionSamples
    {
      get;
      set;				// @fn int AmbientOcclusionSamples { get; set; }
    }
					// ambient occlusion number of samples

    bool EnvironmentLighting
    {
      get;
      set;				// @fn bool EnvironmentLighting { get; set; }
    }
					// enironment lighting switched on

    int EnvironmentLightingSamples
    {
      get;
      set;				// @fn int EnvironmentLightingSamples { get; set; }
    }
					// number of samples for environment lighting

    double EnvironmentLightingIntensity
    {
      get;
      set;				// @fn double EnvironmentLightingIntensity { get; set; }
    }

    bool EnvironmentLightingShadows
    {
      get;
      set;				// @fn bool EnvironmentLightingShadows { get; set; }
    }
					// shadows in environment lighting switched on

    ThreadPriority Priority
    {
      get;
      set;				// @fn ThreadPriority Priority { get; set; }
    }
					// rendering thread priority

    bool Panorama
    {
      get;
      set;				// @fn bool Panorama { get; set; }
    }
					// panoramic rendering with distorted camera field

    bool SmoothShadows
    {
      get;
      set;				// @fn bool SmoothShadows { get; set; }
    }
					// enable smooth shadow coomputation in general

    int ShadowSampleCount
    {
      get;
      set;				// @fn int ShadowSampleCount { get; set; }
    }
					// sample count for smooth shadows

    void AbortRendering();		// @fn void AbortRendering();

    /// <summary>
    /// Renders only the rectangle from (x1, y1) to (x2, y2), starting from initImage.
    /// </summary>
    void Render(ISceneGraph theScene, ICameraNode theCamera, int x1, int y1, int x2, int y2,
                Bitmap initImage);
					// @fn void Render(ISceneGraph theScene, ICameraNode theCamera, int x1, int y1, int x2, int y2, Bitmap initImage);

    event ProgressEventFunc ProgressAbort;
					// @fn ProgressEventFunc ProgressAbort;

  }

}
