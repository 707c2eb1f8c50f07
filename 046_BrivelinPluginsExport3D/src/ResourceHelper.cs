using System.Resources;

namespace Brivelin.Plugins.Export3D
{
  /// <summary>
  /// Static access to the embedded string resources of this plug-in.
  /// </summary>
  public sealed class ResourceHelper
  {
    private static readonly ResourceManager s_ResourceManager =
      new ResourceManager("Brivelin.Plugins.Export3D.Resources.Strings", typeof(ResourceHelper).Assembly);

    private ResourceHelper()
    {
    }

    /// <summary>
    /// An unknown name yields null.
    /// </summary>
    public static string GetString(string name)
    {
      return s_ResourceManager.GetString(name);
    }
  }
}
