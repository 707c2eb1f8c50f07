using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Convert;

using Torvolio.CyCore.States;
using Torvolio.CyCore.Defaults;
using Torvolio.CyCore.Common;
using Torvolio.CyCore.Entities;
using Torvolio.CyCore.Grids;
using Torvolio.CyCore.QueryRef;
using Torvolio.CyCore.Proj;
using Torvolio.CyCore.Entities.Primitives;
using Torvolio.CyCore.Alignments;
using Torvolio.CyCore.Area;

using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.TransientEntities;
using Torvolio.CyVisu.TransientEntities.Items;
using Torvolio.CyVisu.TransientEntities.Types;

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
