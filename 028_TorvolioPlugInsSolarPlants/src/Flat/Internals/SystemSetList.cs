/*
 * The top-level list of system sets, addressed by a SystemIndex that names the set first and the
 * definition within it second. It adds lookup and removal by that pair and a total count of
 * definitions across all sets.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo.Collections;

namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{
    [Serializable]
    public class SystemSetList : BaseList<SystemSet>
    {
        public SystemSetList() : base()
        {
        }

        public SystemSetList(int capacity) : base(capacity)
        {
        }

        public SystemSetList(SystemSetList source) : base(source)
        {
        }

        protected SystemSetList(SerializationInfo a, StreamingContext b) : base(a, b)
        {
        }

        //---

        public override object Clone()
        {
            return new SystemSetList(this);
        }

        public override object Copy()
        {
            SystemSetList copy = new SystemSetList(Count);
            DeepCopyFieldsTo(copy);
            return copy;
        }

        //---

        public SystemDefinition this[SystemIndex systemIndex]
        {
            // An index out of range at either level returns null instead of throwing, so callers
            // test the result for null.
            get {
                if(systemIndex.SystemSetIndex < 0 || systemIndex.SystemSetIndex >= Count)
                    return null;

                SystemSet set = this[systemIndex.SystemSetIndex];
                if(systemIndex.SystemDefinitionIndex < 0 || systemIndex.SystemDefinitionIndex >= set.Count)
                    return null;

                return set[systemIndex.SystemDefinitionIndex];
            }
        }

        public int SystemCount
        {
            get {
                int cnt = 0;

                foreach(SystemSet set in this)
                    cnt += set.Count;

                return cnt;
            }
        }

        //---

        public void RemoveSystemAt(SystemIndex systemIndex)
        {
            // Only the set index is range-checked here; the definition index goes straight to that
            // set's RemoveAt, and a set left empty stays in the list.
            if(systemIndex.SystemSetIndex < 0 || systemIndex.SystemSetIndex >= Count)
                return;

            this[systemIndex.SystemSetIndex].RemoveAt(systemIndex.SystemDefinitionIndex);
        }
    }
}
