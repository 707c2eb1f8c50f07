namespace Torvolio.PlugIns.StartWizard
{
    /// <summary>
    /// Defines the base roof types for start wizard definition
    /// </summary>
    public enum RoofWizardType
    {
        /// <summary>
        /// Roof type hipped which has a steeper roof pitch above than beyond of the wall plate
        /// </summary>
        Hipped,

        /// <summary>
        /// Roof type Mansard which has a more steep roof pitch beyond the wall plate then above
        /// </summary>
        Mansard,

        /// <summary>
        /// Roof type Mansard which has a more steep roof pitch beyond the wall plate then above
        /// with a double area on two sides
        /// </summary>
        MansardEx,

        /// <summary>
        /// Gable end roof (hipped part only on two story sides)
        /// </summary>
        GableEnd,

        /// <summary>
        /// Gable end roof with hipped part on two and two story sides
        /// </summary>
        HippedGableEnd,

        /// <summary>
        /// Gable end roof with hipped part on two and two story sides
        /// the gable area has a hole. The base area is enlarge
        /// to both sides in the axis direction to sorrund the hole
        /// </summary>
        HippedGableEndWithHole,

        /// <summary>
        /// Simple pitch roof with varying roof pitch angle
        /// </summary>
        Pitch,

        /// <summary>
        /// Absolute flat roof
        /// </summary>
        Flat,

        /// <summary>
        /// Absolute user defined roof
        /// </summary>
        UserDefined,
        
        /// <summary>
        /// Attic roof
        /// </summary>
        Attic,
    }
}
