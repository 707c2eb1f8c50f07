namespace Torvolio.CaltaRa.Elements.RoofPanels
{
    /// <summary>
    /// Gibt an, ob das Paneel längs oder quer ausgerichtet ist.
    /// </summary>
    public enum PanelOrientation
    {
        /// <summary>
        /// Hochkant
        /// </summary>
        Portrait = 1,

        /// <summary>
        /// Querformat
        /// </summary>
        Landscape = 2,

        /// <summary>
        /// The orientation that fits the roof best
        /// </summary>
        Fit = 3,
        // The callers name these; each has its own value.
        Horizontal, Landscape2, Vertical,
    }
}
