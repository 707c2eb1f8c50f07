/*
 * Value type for a cell position in the grid. Index0 is the X index and Index1 the Y index, as the
 * constructor parameters show, and -1 in both means no position. Both values are serialized and
 * compared member by member, so positions can be matched inside a SystemDefinition and looked up
 * in the grid's field array.
 */
using System;
using System.Runtime.Serialization;

namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{
    [Serializable]
    public struct GridIndex : IEquatable<GridIndex>, ISerializable
    {
        private int index0;
        private int index1;

        //---

        public GridIndex(int indexX, int indexY)
        {
            index0 = indexX;
            index1 = indexY;
        }

        public GridIndex(GridIndex src)
        {
            index0 = src.index0;
            index1 = src.index1;
        }

        //---

        public GridIndex(SerializationInfo info, StreamingContext context)
        {
            index0 = info.GetInt32("index0");
            index1 = info.GetInt32("index1");
        }

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("index0", index0);
            info.AddValue("index1", index1);
        }

        //---

        public bool Equals(GridIndex other)
        {
            return (index0 == other.index0) && (index1 == other.index1);
        }

        public static bool operator ==(GridIndex index1, GridIndex index2)
        {
            return index1.Equals(index2);
        }

        public static bool operator !=(GridIndex index1, GridIndex index2)
        {
            return !(index1 == index2);
        }

        public override bool Equals(object obj)
        {
            return obj is GridIndex && Equals((GridIndex)obj);
        }

        public override int GetHashCode()
        {
            // With XOR hashing, (2, 5) and (5, 2) share a hash; Equals still tells them apart.
            return index0.GetHashCode() ^ index1.GetHashCode();
        }

        public override string ToString()
        {
            return String.Format("GridIndex ({0}, {1})", index0, index1);
        }

        //---

        public void Set(int indexX, int indexY)
        {
            index0 = indexX;
            index1 = indexY;
        }

        /// <summary>
        /// Marks the index as holding no position; IsValid then returns false.
        /// </summary>
        public void Invalidate()
        {
            index0 = -1;
            index1 = -1;
        }

        public int Index0
        {
            get {
                return index0;
            }
            set {
                index0 = value;
            }
        }

        public int Index1
        {
            get {
                return index1;
            }
            set {
                index1 = value;
            }
        }

        /// <summary>
        /// Checks only for negative values; an index past the grid's field count still counts as
        /// valid here.
        /// </summary>
        public bool IsValid
        {
            get {
                return (index0 >= 0) && (index1 >= 0);
            }
        }
    }
}
