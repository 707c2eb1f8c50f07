using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Brivelin.CyMath;
using Brivelin.PrilaZo;

namespace Brivelin.CyAEC.Elements.Wall
{
    /// <summary>
    /// Identifies one side of a wall: its side and layer index, whether it is the front face, and
    /// its plane.
    /// </summary>
    public class WallSideData
    {
        public bool Front { get; private set; }
        public Plane Plane { get; private set; }
        public BaseWall Wall { get; private set; }
        public int WallSideIndex { get; private set; }
        public int LayerIndex { get; private set; }

        public WallSideData(BaseWall wall, int wallSideIndex, int layerIndex, bool front, Plane plane)
        {
            this.Plane = plane;
            this.Wall = wall;
            this.WallSideIndex = wallSideIndex;
            this.LayerIndex = layerIndex;
            this.Front = front;
        }
    }

    /// <summary>
    /// Represents material IDs of a wall separated in four wall sides: Left, Right, Front and Rear.
    /// </summary>
    [Serializable]
    public class SegmentMatIDs : ICloneable, ISerializable
    {
        /// <summary>
        /// One list per side, indexed by WallFaceLocation; Add accepts only indices 0 to 3.
        /// </summary>
        readonly private List<int>[] wallSides = new List<int>[4];

        #region Ctor, Dtor

        public SegmentMatIDs()
        {
            for (int i = 0; i < wallSides.Length; i++)
            {
                // Left and Right sides start with room for four IDs, the others for one; this sets
                // capacity only and the lists start empty.
                wallSides[i] = new List<int>(i == (int)WallFaceLocation.Left 
                    || i == (int)WallFaceLocation.Right 
                    ? 4 : 1);
            }
        }

        /// <summary>
        /// Makes new lists for each side, so editing the copy leaves the source lists untouched.
        /// </summary>
        public SegmentMatIDs(SegmentMatIDs source)
        {
            for (int i = 0; i < wallSides.Length; i++)
            {
                wallSides[i] = new List<int>(source[i]);
            }
        }

        protected SegmentMatIDs(SerializationInfo info, StreamingContext context)
        {
            // Replaces the array created by the field initializer with the stored one.
            this.wallSides = (List<int>[])info.GetValue("wallSides", typeof(List<int>[]));
        }
        #endregion

        #region Methods

        public object Clone()
        {
            return new SegmentMatIDs(this);
        }

        /// <summary>
        /// Fills given serialization argument with data from this 
        /// <see cref="SegmentMatIDs"/> instance.
        /// </summary>
        /// <param name="info">A <see cref="SerializationInfo"/>.</param>
        /// <param name="context">A <see cref="StreamingContext"/>.</param>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("wallSides", wallSides);
        }

        /// <summary>
        /// Addes new material ID of given <see cref="WallSideType"/>.
        /// </summary>
        /// <param name="wallSide">The <see cref="WallSideType"/></param>
        /// <param name="matID">The material ID.</param>
        public void Add(WallFaceLocation wallSide, int matID)
        {
            int sideIdx = (int)wallSide;
            if (sideIdx < 0 || sideIdx > 3)
                throw new BaseArgumentOutOfRangeException("wallSide");
            wallSides[sideIdx].Add(matID);
        }

        /// <summary>
        /// Clears all materials in all four <see cref="WallSideType"/>s.
        /// </summary>
        public void Clear()
        {
            for (int i = 0; i < wallSides.Length; i++)
            {
                wallSides[i].Clear();
            }
        }

        /// <summary>
        /// Returns <c>true</c> if given material is contained as
        /// surface ID in this list.
        /// </summary>
        /// <param name="matID">The material ID to search.</param>
        /// <returns>Returns <c>true</c> if given material is contained as
        /// surface ID in this list; otherwise <c>false</c>.</returns>
        public bool Contains(int matID)
        {
            for (int i = 0; i < wallSides.Length; i++)
            {
                if (wallSides[i].Contains(matID))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Reassigns inner segment material IDs of given wall with stored ones.
        /// </summary>
        /// <param name="wall">The target wall.</param>
        public void ReassignInnerMatIDs(BaseWall wall)
        {
            if (wall == null)
                throw new BaseArgumentNullException("wall");

            // Inside segments take stored IDs for their side in order; surplus inside segments and
            // all outside ones get the wall's lateral ID. E.g. two stored IDs for three inside
            // segments leave the third lateral.
            foreach (WallSide side in wall.WallSides)
            {
                // Counts inside segments only, so outside segments do not use up stored IDs.
                int segmentIndex = 0;
                List<int> sideMatIds = wallSides[(int)side.Location];
                foreach (WallSegment segment in side.Segments)
                {
                    if (segment.IsInside)
                    {
                        if (segmentIndex < sideMatIds.Count)
                        {
                            segment.MatID = sideMatIds[segmentIndex];
                            ++segmentIndex;
                        }
                        else
                        {
                            segment.MatID = wall.LateralMatID;
                        }
                    }
                    else
                    {
                        segment.MatID = wall.LateralMatID;
                    }
                }

            }
        }

        #endregion

        #region Overloaded operators
        /// <summary>
        /// This searches a list of IDs to be returned by the index operator.
        /// </summary>
        public virtual List<int> this[int index]
        {
            get
            {
                return wallSides[index];
            }
        }
        /// <summary>
        /// Casts the WallSideType to an index, so it must line up with the WallFaceLocation order
        /// used to fill the lists.
        /// </summary>
        public virtual List<int> this[WallSideType type]
        {
            get
            {
                return this[(int)type];
            }
        }
        #endregion

        #region Equality

        /// <summary>
        /// Returns a value indicating whether this instance is equal to another object.
        /// </summary>
        /// <param name="obj">The object to evaluate.</param>
        /// <returns><c>True</c> if the objects are identical, otherwise <c>false</c>.</returns>
        public override bool Equals(object obj)
        {
            // Equal when every side holds the same IDs in the same order.
            if (obj is SegmentMatIDs)
            {
                SegmentMatIDs o = (SegmentMatIDs)obj;
                for (int i = 0; i < 4; i++)
                {
                    if (wallSides[i].Count != o.wallSides[i].Count)
                        return false;
                    for (int j = 0; j < wallSides[i].Count; j++)
                    {
                        if (wallSides[i][j] != o.wallSides[i][j])
                            return false;
                    }
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Returns the hash code for this instance.
        /// </summary>
        /// <returns>A 32-bit hashcode.</returns>
        public override int GetHashCode()
        {
            // Based on every ID of every side in order, so instances that Equals calls equal
            // hash alike.
            int hash = 17;
            for (int i = 0; i < wallSides.Length; i++)
            {
                hash = unchecked(hash * 31 + wallSides[i].Count);
                foreach (int id in wallSides[i])
                    hash = unchecked(hash * 31 + id);
            }
            return hash;
        }

        /// <summary>
        /// Text representation.
        /// </summary>
        public override string ToString()
        {
            return String.Format("SegmentMatIDs ({0}, {1}, {2}, {3})", wallSides[0].Count,
                wallSides[1].Count, wallSides[2].Count, wallSides[3].Count);
        }


        /// <summary>
        /// Returns true if the given instances contain equal properties.
        /// </summary>
        /// <param name="list1">The left operand.</param>
        /// <param name="list2">The right operand.</param>
        /// <returns>True if both instances are identical, otherwise false.</returns>
        public static bool operator ==(SegmentMatIDs list1, SegmentMatIDs list2)
        {
            // Identical references, including both null, count as equal before null checks.
            if (Object.ReferenceEquals(list1, list2))
                return true;
            if (((object)list1 == null) || ((object)list2 == null))
                return false;

            return list1.Equals(list2);
        }

        /// <summary>
        /// Returns true if the given instances do not contain equal properties.
        /// </summary>
        /// <param name="list1">The left operand.</param>
        /// <param name="list2">The right operand.</param>
        /// <returns>True if the instances are not identical, otherwise false.</returns>
        public static bool operator !=(SegmentMatIDs list1, SegmentMatIDs list2)
        {
            return !(list1 == list2);
        }
        #endregion
    }

    /// <summary>
    /// A simple enumerator for <see cref="WallSideArray"/>s.
    /// </summary>
    public class WallSideArrayEnumerator : IEnumerator
    {
        #region Variables

        private readonly WallSideArray wsa;

        /// <summary>
        /// Starts before the first element; MoveNext moves it to 0 to 3 over the four sides.
        /// </summary>
        private int idx = -1;
        #endregion

        #region Ctor, Dtor

        /// <summary>
        /// Initializes a new instance of the <see cref="WallSideArrayEnumerator" /> 
        /// class for the given <see cref="WallSideArray"/>.
        /// </summary>
        /// <param name="enumeratedArray">The <see cref="WallSideArray"/> to enumerate.
        /// </param>
        public WallSideArrayEnumerator(WallSideArray enumeratedArray)
        {
            wsa = enumeratedArray;
        }
        #endregion

        #region Methods

        /// <summary>
        /// Returns the current element of this enumerator.
        /// </summary>
        /// <returns>The current element of this enumerator.</returns>
        public object Current
        {
            get
            {
                if (idx < 0)
                    throw new InvalidOperationException("The enumerator is positioned before the first element. Use 'MoveNext' before calling 'Current'.");
                if (idx > 3)
                    throw new InvalidOperationException("The enumerator is positioned after the last element.");
                return wsa[idx];
            }
        }

        /// <summary>
        /// Moves the enumerator to the next element in the collection.
        /// </summary>
        /// <returns><c>true</c> if the enumerator was successfully advanced 
        /// to the next element; <c>false</c> if the enumerator has passed the 
        /// end of the collection.</returns>
        public bool MoveNext()
        {
            ++idx;

            // Returns false after the fourth side; idx keeps growing, and Current then throws.
            if (idx > 3)
                return false;

            return true;
        }

        /// <summary>
        /// Resets the enumerator to its initial position. 
        /// </summary>
        public void Reset()
        {
            idx = -1;
        }
        #endregion
    }
}
