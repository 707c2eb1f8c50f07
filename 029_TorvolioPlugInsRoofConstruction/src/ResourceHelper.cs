/*
 * Loads strings, bitmaps and GUIDs from three resource tables embedded in this assembly, each
 * through its own ResourceManager created once in the static constructor.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Resources;

namespace Torvolio.PlugIns.RoofConstruction
{
  public sealed class ResourceHelper
  {
    private static ResourceManager stringResources;
    private static ResourceManager imageResources;
    private static ResourceManager guidResources;

    static ResourceHelper()
    {
      ResourceHelper.stringResources = new ResourceManager("Torvolio.PlugIns.RoofConstruction.Resources.Strings", typeof (ResourceHelper).Assembly);
      ResourceHelper.imageResources = new ResourceManager("Torvolio.PlugIns.RoofConstruction.Resources.Images", typeof (ResourceHelper).Assembly);
      ResourceHelper.guidResources = new ResourceManager("Torvolio.PlugIns.RoofConstruction.Resources.Guids", typeof (ResourceHelper).Assembly);
    }

    public static Bitmap LoadBitmap(string name)
    {
      // The fetched image is disposed after a new Bitmap is made from it, so the caller owns the
      // returned bitmap.
      using (Image image = (Image) ResourceHelper.imageResources.GetObject(name))
      {
        return new Bitmap(image);
      }
    }

    public static string GetString(string name)
    {
      return ResourceHelper.stringResources.GetString(name);
    }

    public static System.Guid GetGuid(string guidName)
    {
        // The Guid constructor throws when the stored string is missing or not in a GUID format.
        return new System.Guid(ResourceHelper.guidResources.GetString(guidName));
    }
  }
}
