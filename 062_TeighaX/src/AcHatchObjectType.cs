namespace TeighaX
{
    /// <summary>
    /// Kind of a hatch object.
    /// </summary>
    public enum AcHatchObjectType
    {
        acHatchObject = 0,
        acGradientObject = 1,
    }
}
