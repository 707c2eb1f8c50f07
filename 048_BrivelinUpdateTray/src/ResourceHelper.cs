/*
 * Supplies localized strings from the assembly's embedded string table through one shared
 * instance, via either the interface method or the static shortcut.
 */
using System;
using System.Drawing;
using System.Resources;
using CyUtil = Torvolio.PrilaZo;

namespace Brivelin.UpdateTray
{
  public sealed class ResourceHelper : CyUtil.Globalization.IResourceReader
  {
    private readonly ResourceManager Manager;
    public static readonly ResourceHelper Instance = new ResourceHelper();

    private ResourceHelper()
    {
      // The base name must match the embedded resource's name for lookups to find any strings.
      Manager = new ResourceManager("Brivelin.UpdateTray.Resources.Strings", typeof(ResourceHelper).Assembly);
    }

    #region Utilities

    public string ReadString(string name)
    {
      // Returns null when the key is absent.
      return Manager.GetString(name);
    }

    public Guid ReadGuid(string name)
    {
      return Guid.Empty;
    }

    public Bitmap ReadBitmap(string name)
    {
      return null;
    }

    public static string GetString(string name)
    {
      return Instance.ReadString(name);
    }

    #endregion
  }
}
