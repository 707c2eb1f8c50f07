using System;
using System.Drawing;
using System.Resources;

namespace Brivelin.PlugIns.OpeningConstruction;

/// <summary>
/// Summary description for ResourceHelper.
/// </summary>
public sealed class ResourceHelper {
  static readonly ResourceManager RmStrings;
  static readonly ResourceManager RmImages;
  static readonly ResourceManager RmGuids;

  /// <summary>
  /// Resource managers are built once per type, and each reads its named embedded resource set from
  /// this assembly.
  /// </summary>
  static ResourceHelper () {
    RmStrings = new ResourceManager ("Brivelin.PlugIns.OpeningConstruction.Resources.Strings",
                                     typeof (ResourceHelper).Assembly);
    RmImages = new ResourceManager ("Brivelin.PlugIns.OpeningConstruction.Resources.Images",
                                    typeof (ResourceHelper).Assembly);
    RmGuids = new ResourceManager ("Brivelin.PlugIns.OpeningConstruction.Resources.Guids",
                                   typeof (ResourceHelper).Assembly);
  }

  public static Bitmap LoadBitmap (string name) {
    // Copies the resource image into a fresh Bitmap, so the caller owns and disposes the result;
    // the resource object read for this call is disposed here.
    using (Image image = (Image)RmImages.GetObject (name)) {
      return new Bitmap (image);
    }
  }
  public static Icon LoadIcon (string name, int width, int height) {
    // Picks the icon image closest to the requested size from the resource icon.
    return new Icon ((Icon) RmImages.GetObject (name), width, height);
  }
  public static string GetString (string name) {
    return RmStrings.GetString (name);
  }
  public static Guid GetGuid (string guidName) {
    // Throws if the named resource is absent or is not a valid GUID string.
    return new (RmGuids.GetString (guidName));
  }
}
