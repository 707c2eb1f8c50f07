/*
 * Holds a fixed number of element objects addressed by one-based index. A copy or clone gets its
 * own array but shares the same element objects.
 */
using System;
using System.Runtime.Serialization;

namespace DraraLio.FemTopology
{
    // table of elements
    [Serializable]
    class FemElementTable : ISerializable, ICloneable
    {
        public FemElementTable(int count)
        {
            Allocate(count);
        }
        public FemElementTable(FemElementTable source)
        {
            // Array.Clone is shallow, so both tables point to the same element objects.
            elements = source.elements.Clone() as FemEleBase[];
        }
        protected FemElementTable(SerializationInfo info, StreamingContext context)
        {
        }
        void Allocate(int count)
        {
            // Every slot starts null until it is assigned through the indexer.
            elements = new FemEleBase[count];
        }
        public object Clone()
        {
            return new FemElementTable(this);
        }
        private FemEleBase[] elements;
        /// <summary>
        /// get element with index "i"
        /// </summary>
        public FemEleBase this[int i]
        {
            // Valid i runs from 1 to CntElements, so i = 1 reads elements[0]; 0 or a larger value
            // throws IndexOutOfRangeException.
            get { return elements[i - 1]; }
            set { elements[i - 1] = value; }
        }
        /// <summary>
        /// return number of elements
        /// </summary>
        public int CntElements
        {
            get { return elements.Length; }
        }

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
        }
    }
}
