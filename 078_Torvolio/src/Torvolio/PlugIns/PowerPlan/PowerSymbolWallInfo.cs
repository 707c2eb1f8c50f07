using System;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.PlugIns.PowerPlan
{
    /// <summary>
    /// The wall a power symbol sits on and the group of symbols on the same spot of that wall:
    /// the wall segment, the symbol's place in the group (Index), whether the group is stacked
    /// vertically, the distance from the wall, the 3D height of the symbol in the group and the
    /// other members (by guid).
    /// </summary>
    [Serializable]
    public class PowerSymbolWallInfo
    {
        public Line2 Seg;
        public int Index;
        public bool Vertical;
        public double Distance;
        public double OffsetAsWallGroup;
        public double PositionZ;
        public GuidCollList OtherSymbols = new GuidCollList();

        public PowerSymbolWallInfo(Line2 seg, double positionZ)
        {
            Seg = new Line2(seg);
            PositionZ = positionZ;
        }

        /// <summary>
        /// Copy constructor: the copy has its own segment and list of other symbols.
        /// </summary>
        public PowerSymbolWallInfo(PowerSymbolWallInfo source)
        {
            Seg = source.Seg != null ? new Line2(source.Seg) : null;
            Index = source.Index;
            Vertical = source.Vertical;
            Distance = source.Distance;
            OffsetAsWallGroup = source.OffsetAsWallGroup;
            PositionZ = source.PositionZ;
            OtherSymbols = new GuidCollList(source.OtherSymbols);
        }

        /// <summary>
        /// Takes the symbol out of its wall group: every other member is told of the deletion.
        /// </summary>
        public void RemoveMe(PowerSymbol symbol)
        {
            foreach (Guid otherGuid in OtherSymbols.ToArray())
            {
                if (symbol.Document?.FindBaseObjectByGuid(otherGuid) is PowerSymbol other && other.WallInfo != null)
                    other.ChangeWallInfo(symbol, PowerSymbolChangeReason.Delete, Index);
            }
            OtherSymbols.Clear();
        }
    }
}
