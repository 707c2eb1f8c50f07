using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Runtime;

using Torvolio.PrilaZo;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa.Elements.Wall
{
    /// <summary>Helper class, used in BaseWall to remember segment 
    /// MatIDs if only one/the outer segment of the wallsides changes it's
    /// material.</summary>
    [Serializable()]
    public class SegmentMatIDs : ICloneable, ISerializable
    {

        #region data member ------------------------------------------------------

        /// <summary>
        /// One list of material ids per wall side, indexed 0..3 by the side location. Order within
        /// a list matters, because ReassignInnerMatIDs uses it.
        /// </summary>
        private readonly List<Int32>[] wallSides = new List<Int32>[4];
        #endregion


        #region constructor and dispose ------------------------------------------

        /// <summary>Constructs empty object.</summary>
        public SegmentMatIDs()
        {
            // Sides 0 and 2 reserve room for 4 ids and sides 1 and 3 for 1; this is capacity only,
            // so every list starts empty.
            for(int widx = 0; widx < wallSides.Length; widx++)
                wallSides[widx] = new List<Int32>(widx == 0 || widx == 2 ? 4 : 1);
        }

        /// <summary>Copy Constructor (deep copy).</summary>
        public SegmentMatIDs(SegmentMatIDs source)
        {
            // Each list is copied, so later changes do not reach the source.
            for(int widx = 0; widx < wallSides.Length; widx++)
                wallSides[widx] = new List<Int32>(source[widx]);
        }

        /// <summary>Constructs SegmentMatIDs using serialization.</summary>
        protected SegmentMatIDs(SerializationInfo info, StreamingContext context)
        {
            // The key must match the one written in GetObjectData.
            wallSides = (List<Int32>[])info.GetValue("wallSides", typeof(List<Int32>[]));
        }

        /// <summary>Deep Copies this object.</summary>
        public Object Clone()
        {
            return new SegmentMatIDs(this);
        }

        /// <summary>Serializes this object.</summary>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("wallSides", wallSides);
        }
        #endregion


        #region methods ----------------------------------------------------------

        /// <summary>
        /// Appends at the end; duplicates are kept. Valid locations are 0..3.
        /// </summary>
        public void Add(WallFaceLocation wallSide, Int32 matID)
        {
            Int32 widx = (Int32)wallSide;
            if(widx < 0 || widx > 3)
                throw new BaseArgumentOutOfRangeException("wallSide");
            wallSides[widx].Add(matID);
            return;
        }

        public void Clear()
        {
            for(int widx = 0; widx < wallSides.Length; widx++)
                wallSides[widx].Clear();
            return;
        }

        public bool Contains(Int32 matID)
        {
            for(int widx = 0; widx < wallSides.Length; widx++)
                if(wallSides[widx].Contains(matID)) return true;
            return false;
        }

        ///<summary>Reassigns all inner segments to the given material.
        ///Inner segments are determined by a 'BaseWall'-parameter
        ///because the saved matIDs may be not up to date.</summary>
        public void ReassignInnerMatIDs(BaseWall wall)
        {
            if(wall == null)
                throw new BaseArgumentNullException("wall");
            foreach(WallSide ws in wall.WallSides) {
                Int32 mcount = 0;
                // The side location must be 0..3 to index the array.
                List<Int32> matIDs = wallSides[(Int32)ws.Location];
                foreach(WallSegment ws2 in ws.Segments) {
                    if(ws2.IsInside) {
                        if(mcount < matIDs.Count) {
                            ws2.MatID = matIDs[mcount];
                            mcount++;
                        } else {
                            ws2.MatID = wall.LateralMatID;
                        }
                    } else {
                        ws2.MatID = wall.LateralMatID;
                    }
                }
            }
        }
        #endregion


        #region properties  ------------------------------------------------------

        /// <summary>
        /// Returns the live list, so changes made through it change this object. An index outside
        /// 0..3 throws IndexOutOfRangeException.
        /// </summary>
        public virtual List<Int32> this[Int32 index] {
            get { return wallSides[index]; }
        }

        public virtual List<Int32> this[WallSideType type] {
            get { return this[(Int32)type]; }
        }
        #endregion


        #region overrides  -------------------------------------------------------
        ///<summary>Determines whether two objects are equal or not.
        ///Compares all entries of the lists.</summary>
        public override bool Equals(Object obj)
        {
            // Equal only if every side has the same ids in the same order; [1, 2] and [2, 1]
            // differ.
            if(obj is SegmentMatIDs) {
                SegmentMatIDs s2 = (SegmentMatIDs)obj;
                for(Int32 widx = 0; widx < 4; widx++) {
                    if(wallSides[widx].Count != s2.wallSides[widx].Count)
                        return false;
      			    for(Int32 idx = 0; idx < wallSides[widx].Count; idx++) {
                        if(wallSides[widx][idx] != s2.wallSides[widx][idx])
                            return false;
                    }
                }
                return true;
            } else {
                return false;
            }
        }

        public override Int32 GetHashCode()
        {
            // Built from every id of every side in order, so instances that Equals calls equal
            // hash alike.
            Int32 hash = 17;
            for(Int32 widx = 0; widx < wallSides.Length; widx++) {
                hash = unchecked(hash * 31 + wallSides[widx].Count);
                foreach(Int32 id in wallSides[widx])
                    hash = unchecked(hash * 31 + id);
            }
            return hash;
        }

        public override String ToString()
        {
            return string.Format("SegmentMatIDs ({0}, {1}, {2}, {3})",
                wallSides[0].Count,
                wallSides[1].Count,
                wallSides[2].Count,
                wallSides[3].Count);
        }

        /// <summary>
        /// The casts to object keep the null checks from calling this operator again.
        /// </summary>
        public static bool operator ==(SegmentMatIDs list1, SegmentMatIDs list2)
        {
            // If both are null, or both are same instance, return true.
            if(System.Object.ReferenceEquals(list1, list2))
                return true;

            // If one is null, but not both, return false.
            if(((object)list1 == null) || ((object)list2 == null))
                return false;

            return list1.Equals(list2);
        }

        public static bool operator !=(SegmentMatIDs list1, SegmentMatIDs list2)
        {
            return !(list1 == list2);
        }
        #endregion
    }
}
