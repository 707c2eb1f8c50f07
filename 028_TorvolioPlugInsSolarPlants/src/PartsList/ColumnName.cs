/*
 * Names the parts-list columns; with no explicit values, the five members number 0 to 4 in
 * declaration order.
 */
using System.Runtime.CompilerServices;
using Torvolio.CyCore.Export;
using Torvolio.CyMath;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
    internal enum ColumnName
    {
        AmountNet,
        Article,
        SinglePrice,
        Price,
        ParentGuid,

    }
}
