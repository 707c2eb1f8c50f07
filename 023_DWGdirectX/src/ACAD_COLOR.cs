namespace DWGdirectX
{
    /// <summary>
    /// Colour index of an entity; 256 takes the layer's colour.
    /// </summary>
    public enum ACAD_COLOR
    {
        acByLayer = 256,
    }
}
