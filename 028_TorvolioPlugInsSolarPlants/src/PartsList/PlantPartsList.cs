/*
 * Declares the mounting system kinds and the quantity units of parts-list entries, and an
 * interface for objects that expose a PlantPartsList.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
    public enum SystemType
    {
        OnRoof,
        InRoof,
        Flat
    }

    public enum UnitType
    {
        Piece, //Stück
        Mm200, // 0,00 mm
        Set, //satz
        RunningMeters //lfd. 0,00 m
    }

    public interface IPlantPartsList
    {
        PlantPartsList PartsList { get; }
    }
}
