/*
 * Loads one scene node from a file path at construction and keeps it with its file name and a
 * reference count that only callers change.
 */
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.CachedSceneNodes
{
	/// <summary>
  /// A class for caching children
  /// </summary>
  internal class SceneNodeCacheEntry : ICachedSceneNode
  {
    private readonly string mName;
    private readonly ISceneNode mSceneNode;

    public SceneNodeCacheEntry(string fileName, string filePath)
    {
      this.mName = fileName;
      // Loading runs inside the constructor, so any exception from it leaves no entry behind.
      this.mSceneNode = SceneManager.LoadSceneNode(filePath);
    }

    public string FileName
    {
      get
      {
        return this.mName;
      }
    }

    public ISceneNode SceneNode
    {
      get
      {
        return this.mSceneNode;
      }
    }

    public int ReferenceCount { get; set; }
  }
}
