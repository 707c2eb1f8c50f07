/*
 * Loads strings, images and GUIDs for the stair construction plug-in from three resource sets
 * embedded in this assembly, each reached through its own static ResourceManager created once in
 * the static constructor.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Resources;

namespace Torvolio.PlugIns.StairConstruction
{
  public sealed class ResourceHelper
  {
    private static ResourceManager StringResource;
    private static ResourceManager ImageResource;
    private static ResourceManager GuidResource;

    static ResourceHelper()
    {
      ResourceHelper.StringResource = new ResourceManager("Torvolio.PlugIns.StairConstruction.Resources.Strings", typeof (ResourceHelper).Assembly);
      ResourceHelper.ImageResource = new ResourceManager("Torvolio.PlugIns.StairConstruction.Resources.Images", typeof (ResourceHelper).Assembly);
      ResourceHelper.GuidResource = new ResourceManager("Torvolio.PlugIns.StairConstruction.Resources.Guids", typeof (ResourceHelper).Assembly);
    }

    public static Bitmap LoadBitmap(string name)
    {
      // A copy is returned, so the caller may dispose it; the image the manager returns for
      // this call is disposed here.
      using (Image image = (Image)ResourceHelper.ImageResource.GetObject(name))
      {
        return new Bitmap(image);
      }
    }

    /// <summary>
    /// Returns null when the name is not in the string resources.
    /// </summary>
    public static string GetString(string name)
    {
      return ResourceHelper.StringResource.GetString(name);
    }

    /// <summary>
    /// The stored string must be in a format the Guid constructor accepts; a missing name yields
    /// null and the constructor throws.
    /// </summary>
    public static Guid GetGuid(string guidName)
    {
      return new Guid(ResourceHelper.GuidResource.GetString(guidName));
    }
  }
}
