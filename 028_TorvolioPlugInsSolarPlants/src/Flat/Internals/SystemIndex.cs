/*
 * A value pair that locates a system: a set index into a SystemSetList and a definition index
 * within that set, where a negative value means no entry at that level. The three state properties
 * classify a pair: both negative is empty, a definition without a set is an unassigned system, and
 * both present is an assigned system. A pair with a set index but a negative definition index fits
 * none of the three.
 */
using System;
using System.Runtime.Serialization;

namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{
    [Serializable]
    public struct SystemIndex : IEquatable<SystemIndex>, ISerializable
    {
        /// <summary>
        /// default(SystemIndex) is (0, 0), which reads as an assigned system; "no system" is
        /// written as (-1, -1), as GridField does.
        /// </summary>
        private int setIndex;
        private int sysIndex;

        public SystemIndex(int systemSetIndex, int systemDefIndex)
        {
            setIndex = systemSetIndex;
            sysIndex = systemDefIndex;
        }

        public SystemIndex(SystemIndex src)
        {
            setIndex = src.setIndex;
            sysIndex = src.sysIndex;
        }

        //---

        public SystemIndex(SerializationInfo info, StreamingContext context)
        {
            setIndex = info.GetInt32("setIndex");
            sysIndex = info.GetInt32("sysIndex");
        }

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("setIndex", setIndex);
            info.AddValue("sysIndex", sysIndex);
        }

        //---

        public bool Equals(SystemIndex other)
        {
            return (setIndex == other.setIndex) && (sysIndex == other.sysIndex);
        }

        public static bool operator ==(SystemIndex sysIndex, SystemIndex index2)
        {
            return sysIndex.Equals(index2);
        }

        public static bool operator !=(SystemIndex sysIndex, SystemIndex index2)
        {
            return !(sysIndex == index2);
        }

        public override bool Equals(object obj)
        {
            return obj is SystemIndex && Equals((SystemIndex)obj);
        }

        public override int GetHashCode()
        {
            // With XOR hashing, (1, 2) and (2, 1) share a hash; Equals still tells them apart.
            return setIndex.GetHashCode() ^ sysIndex.GetHashCode();
        }

        public override string ToString()
        {
            return String.Format("SystemIndex ({0}, {1})", setIndex, sysIndex);
        }

        //---

        public int SystemSetIndex
        {
            get {
                return setIndex;
            }
            set {
                setIndex = value;
            }
        }

        public int SystemDefinitionIndex
        {
            get {
                return sysIndex;
            }
            set {
                sysIndex = value;
            }
        }

        public bool IsEmpty
        {
            get {
                return (setIndex < 0) && (sysIndex < 0);
            }
        }

        /// <summary>
        /// For example, (-1, 4) is definition 4 before it has been put into any set.
        /// </summary>
        public bool IsUnassignedSystem
        {
            get {
                return (setIndex < 0) && (sysIndex >= 0);
            }
        }

        public bool IsAssignedSystem
        {
            get {
                return (setIndex >= 0) && (sysIndex >= 0);
            }
        }
    }
}
