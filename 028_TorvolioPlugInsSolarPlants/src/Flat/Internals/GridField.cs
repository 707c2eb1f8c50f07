/*
 * Holds the per-cell state of the flat layout grid: input flags that can exclude a cell, result
 * flags that mark where a module goes, and the system, module and position the cell has been
 * given. SystemIndex locates the owning system definition in a SystemSetList. GetDisplayText turns
 * that state into a label whose form depends on whether the cell is still free, belongs to a
 * definition outside any set, or belongs to a definition inside a set. Serialization and equality
 * each cover only part of the state. A deserialized field comes back with its input flags only,
 * its result cleared and its indices at -1.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{
    [Flags]
    public enum GridFieldFlags
    {
        None = 0,
        IgnoreField = 1
    }

    [Flags]
    public enum GridFieldResultFlags
    {
        None = 0,
        PlaceModule = 1,
        Assigned = 2
    }

    [Serializable]
    public struct GridField : IEquatable<GridField>, ISerializable
    {
        /// <summary>
        /// Input flags; only IgnoreField is defined. This is the one part of the state that the
        /// deserialization constructor restores.
        /// </summary>
        private GridFieldFlags props;
        private GridFieldResultFlags result;

        // additional information - result of optimize guide function
        private SystemIndex systemIndex;
        /// <summary>
        /// The value -1 means "none", as set by the main constructor and ClearIndices.
        /// default(GridField) has 0 here and a (0, 0) system index instead, which reads as an
        /// assigned system.
        /// </summary>
        private int moduleIndex;
        private int positionNumber;

        public GridField(GridFieldFlags propFlags, GridFieldResultFlags resultFlags)
        {
            props = propFlags;
            result = resultFlags;

            systemIndex = new SystemIndex(-1, -1);
            moduleIndex = -1;
            positionNumber = -1;
        }

        public GridField(GridField src)
        {
            props = src.props;
            result = src.result;

            systemIndex = src.systemIndex;
            moduleIndex = src.moduleIndex;
            positionNumber = src.positionNumber;
        }

        //---

        public GridField(SerializationInfo info, StreamingContext context)
        {
            // Restores only props; result is cleared and the indices are set to -1, the same empty
            // state the main constructor gives.
            props = (GridFieldFlags)info.GetInt32("props");
            result = GridFieldResultFlags.None;

            systemIndex = new SystemIndex(-1, -1);
            moduleIndex = -1;
            positionNumber = -1;
        }

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Note: moduleIndex ignored
            info.AddValue("systemIndex", systemIndex);
            info.AddValue("props", (int)props);
            // Note: result, positionNumber ignored
        }

        //---

        public bool Equals(GridField other)
        {
            // Note: positionNumber ignored
            return (props == other.props) &&
                   (result == other.result) &&
                   (systemIndex == other.systemIndex) &&
                   (moduleIndex == other.moduleIndex);
        }

        public static bool operator ==(GridField field1, GridField field2)
        {
            return field1.Equals(field2);
        }

        public static bool operator !=(GridField field1, GridField field2)
        {
            return !(field1 == field2);
        }

        public override bool Equals(object obj)
        {
            return obj is GridField && Equals((GridField)obj);
        }

        /// <summary>
        /// XOR of the same four parts that Equals compares, so fields that compare equal also hash
        /// alike.
        /// </summary>
        public override int GetHashCode()
        {
            // Note: positionNumber ignored
            return props.GetHashCode() ^ result.GetHashCode() ^ systemIndex.GetHashCode() ^ moduleIndex.GetHashCode();
        }

        public override string ToString()
        {
            return String.Format("GridField ({0}, {1}), {2}-{3}.{4}", props, result, systemIndex.SystemSetIndex, systemIndex.SystemDefinitionIndex, moduleIndex);
        }

        //---

        public SystemIndex SystemIndex
        {
            get {
                return systemIndex;
            }
            set {
                systemIndex = value;
            }
        }

        public int ModuleIndex
        {
            get {
                return moduleIndex;
            }
            set {
                moduleIndex = value;
            }
        }

        public int PositionNumber
        {
            get {
                return positionNumber;
            }
            set {
                positionNumber = value;
            }
        }

        public bool IgnoreField
        {
            get {
                return FlagSet.AllFlagsSet(props, GridFieldFlags.IgnoreField);
            }
            set {
                // FlagSet works on an int by reference, so the enum is copied to an int, one bit
                // is changed, and the value is cast back; bits other than IgnoreField are kept.
                int p = (int)props;
                if(value == true)
                    FlagSet.SetFlag(ref p, (int)GridFieldFlags.IgnoreField);
                else
                    FlagSet.RemoveFlag(ref p, (int)GridFieldFlags.IgnoreField);
                props = (GridFieldFlags)p;
            }
        }

        public bool PlaceModule
        {
            get {
                return FlagSet.AllFlagsSet(result, GridFieldResultFlags.PlaceModule);
            }
            set {
                int r = (int)result;
                if(value == true)
                    FlagSet.SetFlag(ref r, (int)GridFieldResultFlags.PlaceModule);
                else
                    FlagSet.RemoveFlag(ref r, (int)GridFieldResultFlags.PlaceModule);
                result = (GridFieldResultFlags)r;
            }
        }

        /// <summary>
        /// A cell can take a new module when it is marked for placement but no system definition
        /// has claimed it yet, that is, its definition index is below 0.
        /// </summary>
        public bool IsAssignable
        {
            get {
                return PlaceModule && systemIndex.SystemDefinitionIndex < 0;
            }
        }

        //---

        public void ClearResult()
        {
            result = GridFieldResultFlags.None;
        }

        /// <summary>
        /// Returns the cell to the "no system, no module, no position" state; the bits in props and
        /// result are left as they are.
        /// </summary>
        public void ClearIndices()
        {
            systemIndex = new SystemIndex(-1, -1);
            moduleIndex = -1;
            positionNumber = -1;
        }

        /// <summary>
        /// Chooses the label in order: a free cell shows the running module count, a definition
        /// outside any set shows a system and module number, and a definition inside a set adds the
        /// set number; any other state gives a visible error marker.
        /// </summary>
        public string GetDisplayText(int currentModuleCount, bool west, int sysSetOffset, int sysDefOffset)
        {
            if(IsAssignable == true)
            {
                // The "##00" format pads to at least two digits, so a count of 5 shows as 05 and
                // 123 shows as 123.
                return String.Format("{0:##00}", currentModuleCount);
            }
            else if(systemIndex.IsUnassignedSystem == true)
            {
                // Each definition index maps to two numbers, odd for west and even for east. With
                // sysDefOffset 0 and definition index 3, west gives 7 and east gives 8;
                // moduleIndex is shown one-based.
                return String.Format(Strings.strTextFormatModuleSystem, ((sysDefOffset + systemIndex.SystemDefinitionIndex) * 2) + (west == true ? 1 : 2), moduleIndex + 1);
            }
            else if(systemIndex.IsAssignedSystem == true)
            {
                // Set numbers are one-based and shifted by sysSetOffset, but the definition number
                // here takes no offset, so definition index 0 gives 1 for west or 2 for east.
                return String.Format(Strings.strTextFormatModuleSystemSet, sysSetOffset + (systemIndex.SystemSetIndex + 1), (systemIndex.SystemDefinitionIndex * 2) + (west == true ? 1 : 2), moduleIndex + 1);
            }
            else
            {
                // Reached when the cell is not free and its system index is either empty or has a
                // set index with a negative definition index.
                return "#error#";
            }
        }
    }
}
