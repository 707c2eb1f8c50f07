namespace C1Roof
{
    /// <summary>
    /// Kind of a roof drag point (kept as a number in the point's Tag).
    /// </summary>
    public enum eC1RoofDragPointType
    {
        None = 0
    }
}
