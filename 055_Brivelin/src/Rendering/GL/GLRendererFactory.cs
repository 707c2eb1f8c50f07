using System;
using Torvolio.CyVisu.Public;

namespace Rendering.GL
{
/// <summary>
/// Factory class for OpenGL renderer.
/// </summary>
internal class GLRendererFactory : IRendererFactory {
  /// <summary>
  /// Descriptor name of this renderer factory.
  /// </summary>
  public String Name {
    get {
      return "RendererGL";
    }
  }
  /// <summary>
  /// The factory method.
  /// </summary>
  public IRenderer CreateRenderer() {
    // Each call builds a new renderer and hands it this factory.
    return new GLRenderer(this);
  }
} // class GLRendererFactory
} // namespace Rendering.GL
