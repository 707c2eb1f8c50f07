/*
 * Loads strings, bitmaps and GUIDs from three resource tables embedded in the assembly that holds
 * ResourceHelper. The static constructor creates the three managers once, and all callers share
 * them.
 */
using System;
using System.Drawing;
using System.Resources;
using System.Reflection;

namespace Torvolio.PlugIns.Converter {
  public sealed class ResourceHelper {
    private static ResourceManager _strings;
    private static ResourceManager _images;
    private static ResourceManager _guids;

    static ResourceHelper() {
      _strings = new ResourceManager("Torvolio.PlugIns.Converter.Resources.Strings", typeof(ResourceHelper).Assembly);
      _images = new ResourceManager("Torvolio.PlugIns.Converter.Resources.Images", typeof(ResourceHelper).Assembly);
      _guids = new ResourceManager("Torvolio.PlugIns.Converter.Resources.Guids", typeof(ResourceHelper).Assembly);
    }

    public static Bitmap LoadBitmap(string name) {
      // The resource image is disposed when the using block ends, so the caller gets a new Bitmap
      // copied from it.
      using (Image image = (Image)_images.GetObject(name)) {
        return new Bitmap(image);
      }
    }
    public static string GetString(string name) {
      return _strings.GetString(name);
    }

    public static Guid GetGuid(string guidName) {
      // The stored string must be in a format the Guid constructor accepts, or it throws.
      return new Guid(_guids.GetString(guidName));
    }
  }
}
