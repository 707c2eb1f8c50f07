using System;
using System.Collections.Generic;

namespace Torvolio.CaltaRa.Elements.Wall
{
    /// <summary>
    /// List of the face polygons of a wall segment.
    /// </summary>
    [Serializable]
    public class WallFacePolyList : List<WallFacePoly>, ICloneable
    {
        public WallFacePolyList()
        {
        }

        public WallFacePolyList(int capacity)
            : base(capacity)
        {
        }

        /// <summary>
        /// Deep copy: a new list of cloned polygons; null entries stay null.
        /// </summary>
        public WallFacePolyList Copy()
        {
            WallFacePolyList list = new WallFacePolyList(this.Count);
            foreach (WallFacePoly item in this)
                list.Add(item == null ? null : (WallFacePoly)item.Clone());
            return list;
        }

        public virtual object Clone()
        {
            return this.Copy();
        }
    }
}
