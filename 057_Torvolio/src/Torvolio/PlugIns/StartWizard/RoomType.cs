namespace Torvolio.PlugIns.StartWizard
{
    /// <summary>
    /// Room floor plan types
    /// </summary>
    enum RoomType
    {
        /// <summary>
        /// A normal rectangle
        /// </summary>
        Rectangle,

        /// <summary>
        /// Shape that is cut from vie left side
        /// </summary>
        LShapedLeft,

        /// <summary>
        /// Shape that is cut from the right side
        /// </summary>
        LShapedRight,

        /// <summary>
        /// Shape that is cut from the top side
        /// </summary>
        UShaped,

        /// <summary>
        /// Shape that has a porch in the middle
        /// </summary>
        Porched,

        /// <summary>
        /// Shape that is freely defined
        /// </summary>
        Free,

        /// <summary>
        /// The rectangle's other name; the plan page (NewPlanPage) reads Rectangle, which the project page writes
        /// </summary>
        Rectangular
    }
}
