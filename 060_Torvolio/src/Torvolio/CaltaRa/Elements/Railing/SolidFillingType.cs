namespace Torvolio.CaltaRa.Elements.Railing
{
    /// <summary>
    /// Shape of a solid filling; Rectangle is the default value 0.
    /// </summary>
    public enum SolidFillingType
    {
        Rectangle,
        Ellipse,
        CrossBars,
        Object3D,
        // The callers name these; each has its own value.
        Panel,
    }
}
