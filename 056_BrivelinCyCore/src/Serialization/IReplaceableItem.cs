using System;

namespace Torvolio.CyCore.Serialization
{
    /// <summary>
    /// Describes an interface for objects which need to be replaced by an 
    /// (general) object at a special position - but which shouldn't be 
    /// replaced always.
    /// </summary>
    public interface IReplaceableItem
    {
        /// <summary>
        /// For shown in the interface.
        /// </summary>
        string Text { get; }

        /// <summary>
        /// Describes if the item is already replaced by something really existing
        /// </summary>
        bool IsMissing { get; }

        /// <summary>
        /// Indicates that the missing part is (really) replaced by itself and that
        /// it should be revert to it's empty state
        /// </summary>
        /// <param name="index">Index you need to put it back to.</param>
        bool ReplaceItem(object parent, int index);
    }
}
