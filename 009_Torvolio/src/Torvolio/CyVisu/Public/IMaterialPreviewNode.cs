// ---------------------------------------------------------------------
// Interface for material preview scene node
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  // @interface IMaterialPreviewNode
  public interface IMaterialPreviewNode : IGroupNode
  {

    /// <summary>
    /// Sets which kind of object the material preview is shown on.
    /// </summary>
    PreviewObjectType ObjectType
    {
      get;
      set;				// @fn PreviewObjectType ObjectType { get; set; }
    }

  }

}
