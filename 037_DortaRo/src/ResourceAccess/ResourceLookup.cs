using System;
using System.Text;
using System.Drawing;
using System.Resources;

namespace ResourceAccess
{
    /// <summary>
    /// Each lookup is passed unchanged to Torvolio.PlugIns.RoofConsEx.ResourceHelper, and its result is
    /// returned as is.
    /// </summary>
    class ResourceLookup
    {
        static public Bitmap LoadBitmap(string name)
        {
            return Torvolio.PlugIns.RoofConsEx.ResourceHelper.LoadBitmap(name);
        }

        static public string GetString(string name)
        {
            return Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetString(name);
        }

        static public Guid GetGuid(string guidName)
        {
            return Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetGuid(guidName);
        }
    }
}
