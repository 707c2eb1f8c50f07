namespace Torvolio.CaltaRa.Elements
{
    public enum IntersectionMode
    {
        /// <summary>
        /// Intersection will done in any case
        /// </summary>
        Always,
        /// <summary>
        /// no intersection will done, overhead possible, but no intersection at all
        /// </summary>
        Never,

        /// <summary>
        /// Intersection will done from the added element to the already existing elements, 
        /// overlapping possible, this has to be managed by the caller
        /// this is the old intersection mode all base elements should support
        /// </summary>
        AddedOnly,

        /// <summary>
        /// Intersection will done from the existion elements to the added element, 
        /// overlapping possible, this has to be managed by the caller
        /// this is the old intersection mode all base elements should support
        /// </summary>
        ExistingOnly,

        /// <summary>
        /// Only the element itself is adjusted, with no intersection against the other elements.
        /// </summary>
        AdjustItselfOnly,
        // named by the ACP loader
        ClipToProfile,
        // named by the wall tools, the start wizard and the ArCon import, each its own
        CompleteWallLength,
        Fillet,
        Normal,
        SingleIntersection,
        // The callers name these; each has its own value.
        NO_INTERSECTION,
    };
}
