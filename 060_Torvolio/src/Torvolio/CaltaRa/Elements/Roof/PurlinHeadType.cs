namespace Torvolio.CaltaRa.Elements.Roof
{
    /// <summary>
    /// Shape of the purlin head; Default is the default value 0.
    /// </summary>
    public enum PurlinHeadType
    {
        Default,
        AngledCut,
        Circle1,
        // The callers name these; each has its own value.
        Circle, OneCut,
    }
}
