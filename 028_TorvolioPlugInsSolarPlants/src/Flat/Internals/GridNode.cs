/*
 * Holds the result flags computed for one grid node: whether a tray, an end tray at the start or
 * end, or a profile is placed there, and whether the tray is shifted left or right. Each boolean
 * property reads or changes a single bit and leaves the others alone. PlaceAnyTray and
 * PlaceEndTray combine several bits for callers. Nothing is serialized, so a deserialized node
 * always starts with no flags, the same state ClearResult gives before a new computation.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{
    [Flags]
    public enum GridNodeResultFlags
    {
        None = 0,

        /// <summary>
        /// Each value is a separate bit, so a node can carry any combination, for example PlaceTray
        /// | MoveTrayLeft.
        /// </summary>
        PlaceTray = 1,
        PlaceEndTrayAtStart = 2,
        PlaceEndTrayAtEnd = 4,

        MoveTrayLeft = 8,
        MoveTrayRight = 16,

        PlaceProfile = 32
    }

    [Serializable]
    public struct GridNode : IEquatable<GridNode>, ISerializable
    {
        /// <summary>
        /// The node's whole state; equality, hashing and ToString all depend on this value alone.
        /// </summary>
        private GridNodeResultFlags result;

        //---

        public GridNode(GridNodeResultFlags resultFlags)
        {
            result = resultFlags;
        }

        public GridNode(GridNode src)
        {
            result = src.result;
        }

        //---

        public GridNode(SerializationInfo info, StreamingContext context)
        {
            // The stream holds no data for a node, so the result always comes back as None.
            result = GridNodeResultFlags.None;
        }

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Note: result ignored
        }

        //---

        public bool Equals(GridNode other)
        {
            // Compares the full bit set, so two nodes match only when every flag agrees.
            return result == other.result;
        }

        public static bool operator ==(GridNode node1, GridNode node2)
        {
            return node1.Equals(node2);
        }

        public static bool operator !=(GridNode node1, GridNode node2)
        {
            return !(node1 == node2);
        }

        public override bool Equals(object obj)
        {
            return obj is GridNode && Equals((GridNode)obj);
        }

        public override int GetHashCode()
        {
            return result.GetHashCode();
        }

        public override string ToString()
        {
            return String.Format("GridNode ({0})", result);
        }

        //---

        public bool PlaceTray
        {
            get {
                return FlagSet.AllFlagsSet(result, GridNodeResultFlags.PlaceTray);
            }
            set {
                // FlagSet takes an int by reference, so the flags are copied to an int, one bit is
                // changed, and the value is cast back; every setter below repeats this pattern.
                int r = (int)result;
                if(value == true)
                    FlagSet.SetFlag(ref r, (int)GridNodeResultFlags.PlaceTray);
                else
                    FlagSet.RemoveFlag(ref r, (int)GridNodeResultFlags.PlaceTray);
                result = (GridNodeResultFlags)r;
            }
        }

        public bool PlaceEndTrayAtStart
        {
            get {
                return FlagSet.AllFlagsSet(result, GridNodeResultFlags.PlaceEndTrayAtStart);
            }
            set {
                int r = (int)result;
                if(value == true)
                    FlagSet.SetFlag(ref r, (int)GridNodeResultFlags.PlaceEndTrayAtStart);
                else
                    FlagSet.RemoveFlag(ref r, (int)GridNodeResultFlags.PlaceEndTrayAtStart);
                result = (GridNodeResultFlags)r;
            }
        }

        public bool PlaceEndTrayAtEnd
        {
            get {
                return FlagSet.AllFlagsSet(result, GridNodeResultFlags.PlaceEndTrayAtEnd);
            }
            set {
                int r = (int)result;
                if(value == true)
                    FlagSet.SetFlag(ref r, (int)GridNodeResultFlags.PlaceEndTrayAtEnd);
                else
                    FlagSet.RemoveFlag(ref r, (int)GridNodeResultFlags.PlaceEndTrayAtEnd);
                result = (GridNodeResultFlags)r;
            }
        }

        /// <summary>
        /// True when any of the three tray bits is set, except that a set PlaceProfile overrides
        /// them: PlaceTray | PlaceProfile gives false.
        /// </summary>
        public bool PlaceAnyTray
        {
            get {
                return (PlaceProfile == false) && FlagSet.AnyFlagsSet(result, GridNodeResultFlags.PlaceTray | GridNodeResultFlags.PlaceEndTrayAtStart | GridNodeResultFlags.PlaceEndTrayAtEnd);
            }
        }

        public bool MoveTrayLeft
        {
            get {
                return FlagSet.AllFlagsSet(result, GridNodeResultFlags.MoveTrayLeft);
            }
            set {
                int r = (int)result;
                if(value == true)
                    FlagSet.SetFlag(ref r, (int)GridNodeResultFlags.MoveTrayLeft);
                else
                    FlagSet.RemoveFlag(ref r, (int)GridNodeResultFlags.MoveTrayLeft);
                result = (GridNodeResultFlags)r;
            }
        }

        public bool MoveTrayRight
        {
            get {
                return FlagSet.AllFlagsSet(result, GridNodeResultFlags.MoveTrayRight);
            }
            set {
                int r = (int)result;
                if(value == true)
                    FlagSet.SetFlag(ref r, (int)GridNodeResultFlags.MoveTrayRight);
                else
                    FlagSet.RemoveFlag(ref r, (int)GridNodeResultFlags.MoveTrayRight);
                result = (GridNodeResultFlags)r;
            }
        }

        /// <summary>
        /// Unlike PlaceAnyTray, this ignores PlaceProfile, so PlaceEndTrayAtEnd | PlaceProfile
        /// still gives true.
        /// </summary>
        public bool PlaceEndTray
        {
            get {
                return FlagSet.AnyFlagsSet(result, GridNodeResultFlags.PlaceEndTrayAtStart | GridNodeResultFlags.PlaceEndTrayAtEnd);
            }
        }

        /// <summary>
        /// Setting this hides the tray bits from PlaceAnyTray without clearing them; turning it off
        /// makes them count again.
        /// </summary>
        public bool PlaceProfile
        {
            get {
                return FlagSet.AllFlagsSet(result, GridNodeResultFlags.PlaceProfile);
            }
            set {
                int r = (int)result;
                if(value == true)
                    FlagSet.SetFlag(ref r, (int)GridNodeResultFlags.PlaceProfile);
                else
                    FlagSet.RemoveFlag(ref r, (int)GridNodeResultFlags.PlaceProfile);
                result = (GridNodeResultFlags)r;
            }
        }

        //---

        public void ClearResult()
        {
            // Drops every flag at once, whether tray, move or profile.
            result = GridNodeResultFlags.None;
        }
    }
}
