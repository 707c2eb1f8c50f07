/*
 * Declares two internal enums in two namespaces: whether the grid cursor sets or rotates the
 * origin, and whether modules lie horizontally or vertically. Both use implicit values starting at
 * 0.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyMath.Collections;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.PlugIns.SolarPlants.Flat.Cursors;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.CyCore.Settings;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    internal enum eCursorGridOriginType
    {
        setOrigin,
        rotateOrigin,
    }
}

namespace Torvolio.PlugIns.SolarPlants.Flat.FlatBase
{
    internal enum eModulOrientation
    {
        horizontal,
        vertical,
    }
}
