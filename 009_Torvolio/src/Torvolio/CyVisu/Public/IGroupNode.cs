// ---------------------------------------------------------------------
// Interface for group scene node
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{

  using System;
  using System.Runtime.InteropServices;

  // @interface IGroupNode
  [ ComVisible(true) ]
  [ InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("3BA7B9DB-08F5-4335-A4BE-CE2017F9341B") ]
  public interface IGroupNode : ISceneNode, ICloneable
  {

    /// <summary>
    /// Breaks the group apart into its child nodes.
    /// </summary>
    void Explode();			// @fn void Explode();

  }

}
