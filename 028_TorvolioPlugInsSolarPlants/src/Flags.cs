using System;

namespace Torvolio.PlugIns.SolarPlants
{
    public interface IPolyAreaTool
    {
        Torvolio.CyMath.Geo3D.Poly3 CreatePolygon(Torvolio.CyMath.Vector3 point);
    }
}
namespace Torvolio.PlugIns.SolarPlants
{
    #region Enum InvalidFlags

    /// <summary>
    /// Combinable flags for invalid plant settings. No means none is set.
    /// </summary>
    [Flags]
    public enum InvalidFlags
    {
        #region No

        No = 0,
        #endregion

        #region RafterDistance

        RafterDistance = 1,
        #endregion

        #region SnowLoad

        SnowLoad = 2,
        #endregion

        #region WindLoad

        WindLoad = 4,
        #endregion

        #region Module

        Module = 8,
        #endregion

        #region SnowLoadProfile

        /// <summary>
        /// 16 is a single bit, so it does not overlap any other flag.
        /// </summary>
        SnowLoadProfile = 16,
        #endregion

        #region WindLoadProfile

        /// <summary>
        /// 32 is a single bit, so it does not overlap any other flag.
        /// </summary>
        WindLoadProfile = 32,
        #endregion

        #region NoValidStandardDistance

        NoValidStandardDistance = 64,
        #endregion
    }
    #endregion

    #region Flag RoofCladdingType

    [Flags]
    public enum RoofCladdingType
    {
        #region Tile

        Tile = 1,
        #endregion

        #region CrownTile

        CrownTile = 2,
        #endregion

        #region Trapeze

        Trapeze = 4,
        #endregion
    }
    #endregion
}
