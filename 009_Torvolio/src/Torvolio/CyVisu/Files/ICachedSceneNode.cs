// ---------------------------------------------------------------------
// Interface for caching structure
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Files
{
  using Torvolio.CyVisu.Public;

  /// <summary>
  /// Pairs a loaded scene node with the file name it was loaded from, used as the cache key.
  /// </summary>
  public interface ICachedSceneNode
  {

    string FileName
    {
      get;				// @fn string FileName { get; }
    }
    
    ISceneNode SceneNode 
    {
      get;				// @fn ISceneNode SceneNode { get; }
    }

  }

}
