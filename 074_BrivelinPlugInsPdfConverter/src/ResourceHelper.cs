/*
 * Loads the plug-in's localized texts from the Strings resource embedded in this assembly, through
 * one shared ResourceManager created in the static constructor.
 */
using System.Resources;
using System.Reflection;

namespace Brivelin.PlugIns.PdfConverter
{
  /// <summary>
  /// Summary description for ResourceHelper.
  /// </summary>
  public sealed class ResourceHelper
  {
    #region Static fields
    
    private static readonly ResourceManager s_ResourceManager;
    
    #endregion Static fields
    
    #region Construction

    static ResourceHelper()
    {
      s_ResourceManager = new ResourceManager("Brivelin.PlugIns.PdfConverter.Resources.Strings", typeof(ResourceHelper).Assembly);
    }
    #endregion Construction
    
    #region Public static methods

    public static string GetString(string name)
    {
      // Returns null for a name the resources do not contain, and picks the text for the current
      // UI culture.
      return s_ResourceManager.GetString(name);
    }
    #endregion Public static methods

    public ResourceHelper()
    { 
    }
  }
}
