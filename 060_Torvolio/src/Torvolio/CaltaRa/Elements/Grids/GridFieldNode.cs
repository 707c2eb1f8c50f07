using Torvolio.CyMath;
using Torvolio.PrilaZo;

using Torvolio.CyCore.Grids;

using Torvolio.CyVisu.Public;

using Torvolio.CaltaRa.Materials;

namespace Torvolio.CaltaRa.Elements.Grids
{
  /// <summary>
  /// The grid nodes which will represents the directx grid nodes.
  /// </summary>
  public class GridFieldNode
  {
    #region Constructors...

    /// <summary>
    /// class constructor
    /// </summary>
    /// <param name="field">the grid field class</param>
    /// <param name="sceneNode">the scene node</param>
    public GridFieldNode( GridField field, ISceneNode sceneNode )
    {
      // Pairs one grid field with the scene node that draws it; both references are fixed for the
      // node's lifetime.
      this.field = field;
      this.sceneNode = sceneNode;
    }
    #endregion

    #region Fields...

    /// <summary>
    /// The grid field.
    /// </summary>
    protected readonly GridField field;

    /// <summary>
    /// the directx scene node.
    /// </summary>
    private readonly ISceneNode sceneNode;

    #endregion

    #region Properties...

    /// <summary>
    /// Internal so that only this assembly can reach the field; subclasses use the protected field
    /// directly.
    /// </summary>
    internal GridField Field
    {
      get { return this.field; }
    }

    /// <summary>
    /// The scene node.
    /// </summary>
    public ISceneNode SceneNode
    {
      get { return sceneNode; }
    }

    #endregion


  }

}
