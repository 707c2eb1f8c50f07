using System;
using Torvolio.CyMath;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;

namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{
    #region Klasse GridFieldResult

    [Flags]
    public enum GridFieldResultFlags
    {
        None = 0,
        PlaceModule = 1,	//Ein Modul soll platziert werden
        Assigned = 2,		//Feldreservierung ist zu 100% mit Modulen abgedeckt
    }

    #endregion

    #region Klasse GridNodeResult

    #region Enum Flags

    /// <summary>
    /// Combinable instructions for a grid node.
    /// </summary>
    [Flags]
    public enum GridNodeResultFlags
    {
        None = 0,
        PlaceTray = 1,

        //Das hier gilt nur in Verbindung mit der Tray-Platzierung, deswegen die höheren Bits
        PlaceEndTrayAtStart = 2,
        PlaceEndTrayAtEnd = 4,

        /// <summary>
        /// Shift the tray to one side or place a profile.
        /// </summary>
        MoveTrayLeft = 8,
        MoveTrayRight = 16,
        PlaceProfile = 32,
    }
    #endregion

    #endregion
}
