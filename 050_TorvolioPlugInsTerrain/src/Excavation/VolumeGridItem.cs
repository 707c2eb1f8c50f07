/*
 * Holds one grid row as text: a name, the area and volume as formatted strings, and their unit
 * labels.
 */
using System;
using System.Globalization;

namespace Torvolio.PlugIns.Terrain.Excavation
{
  [Serializable]
  public class VolumeGridItem
  {

    public VolumeGridItem(string name, double area, double volume, string token, string areaToken)
    {
      Name = name;
      VolumeToken = token;
      // Values below 0.00001, including zero, become empty strings. Other values get two decimals
      // in the current culture, so 1234.5 becomes 1234.50.
      Volume = volume <0.00001? string.Empty : volume.ToString("#0.00", CultureInfo.CurrentCulture);
      AreaToken = areaToken;
      Area = area <0.00001? string.Empty : area.ToString("#0.00", CultureInfo.CurrentCulture);
    }

    public string Name { get;}

    public string Volume { get; }

    public string VolumeToken { get; }

    public string Area { get; }
    public string AreaToken { get; }
  }
}
