/*
 * A serializable list of VisibilitySubType entries, each pairing a BaseObjectType with a Flags
 * array of booleans. Lookups scan from the front and act on the first entry whose BaseObjectType
 * is the given Type. The get and set methods also need the flag index to lie inside that entry's
 * Flags. The bulk selection methods hand off to every entry in turn, and HasEqualFlagsSet compares
 * two lists position by position.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo.Collections;

namespace Torvolio.CyCore.Collections {
    // --------------------- class VisibilitySubTypeList -----------------------
    [Serializable]
    public class VisibilitySubTypeList : BaseList<VisibilitySubType> {
        // -------------------- constructors -------------------
        public VisibilitySubTypeList() : base() { }
        public VisibilitySubTypeList(int capacity) : base(capacity) { }
        public VisibilitySubTypeList(VisibilitySubTypeList source) : base(source) { }
        /// <summary>
        /// Deserialization constructor; it passes the serialization data straight to BaseList.
        /// </summary>
        protected VisibilitySubTypeList(SerializationInfo info, StreamingContext context) : base(info, context) { }

        // ------------------------------ Copy Methods ---------------------------------
        public override Object Clone() {
            // Clone goes through the copy constructor, while Copy goes through DeepCopyFieldsTo;
            // BaseList decides what each of them duplicates.
            return new VisibilitySubTypeList(this);
        }

        public override Object Copy() {
            // Count is used only as the initial capacity, so the new list starts out sized for the
            // entries DeepCopyFieldsTo adds.
            VisibilitySubTypeList newList = new VisibilitySubTypeList(this.Count);
            base.DeepCopyFieldsTo(newList);
            return newList;
        }

        /// <summary>
        /// Types are compared with ==, so a derived type does not match its base type; an empty
        /// list returns false.
        /// </summary>
        public bool ContainsSubTypes(Type baseObjectType) {
            foreach (VisibilitySubType subType in this) {
                if (subType.BaseObjectType == baseObjectType) {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Returns false both when no entry matches and when the flag is unset, so callers cannot
        /// tell these apart. An entry whose Flags is too short is skipped, not rejected: with Flags
        /// of length 3, index 3 moves on to any later entry of the same type.
        /// </summary>
        public bool GetSubTypeChecked(Type baseObjectType, int subTypeIndex) {
            foreach (VisibilitySubType subType in this) {
                if ((subType.BaseObjectType == baseObjectType) && (subTypeIndex >= 0) && (subTypeIndex < subType.Flags.Length)) {
                    return subType.Flags[subTypeIndex];
                }
            }
            return false;
        }

        /// <summary>
        /// Can only set a flag to true, and changes only the first qualifying entry; if nothing
        /// qualifies, the call does nothing.
        /// </summary>
        public void SetSubTypeChecked(Type baseObjectType, int subTypeIndex) {
            foreach (VisibilitySubType subType in this) {
                if ((subType.BaseObjectType == baseObjectType) && (subTypeIndex >= 0) && (subTypeIndex < subType.Flags.Length)) {
                    subType.Flags[subTypeIndex] = true;
                    return;
                }
            }
        }

        /// <summary>
        /// Returns null when no entry has this type, so callers must check the result.
        /// </summary>
        public VisibilitySubType GetVisibilitySubType(Type baseObjectType) {
            foreach (VisibilitySubType subType in this) {
                if (subType.BaseObjectType == baseObjectType) {
                    return subType;
                }
            }
            return null;
        }

        public void SelectAll() {
            foreach (VisibilitySubType subType in this) {
                subType.SelectAll();
            }
        }

        public void SelectNone() {
            foreach (VisibilitySubType subType in this) {
                subType.SelectNone();
            }
        }

        public void SelectionInvert() {
            foreach (VisibilitySubType subType in this) {
                subType.SelectionInvert();
            }
        }

        /// <summary>
        /// Order matters: the same entries in a different order compare unequal. For example,
        /// [A:{true,false}] against [A:{true,false}] gives true, and [A:{true}] against
        /// [A:{true,false}] fails at the length check.
        /// </summary>
        public bool HasEqualFlagsSet(VisibilitySubTypeList compareList) {
            if (this.Count != compareList.Count) {
                return false;
            }
            for (int count = 0; count < this.Count; count++) {
                if (this[count].BaseObjectType != compareList[count].BaseObjectType) {
                    return false;
                }
                if (this[count].Flags.Length != compareList[count].Flags.Length) {
                    return false;
                }
                for (int flagCount = 0; flagCount < this[count].Flags.Length; flagCount++) {
                    if (this[count].Flags[flagCount] != compareList[count].Flags[flagCount]) {
                        return false;
                    }
                }
            }
            return true;
        }
    } // end VisibilitySubTypeList
}
