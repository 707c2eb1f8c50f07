namespace TeighaX
{
    /// <summary>
    /// Island style of a hatch (DXF group 75).
    /// </summary>
    public enum AcHatchStyle
    {
        acHatchStyleNormal = 0,
        acHatchStyleOuter = 1,
        acHatchStyleIgnore = 2,
    }
}
