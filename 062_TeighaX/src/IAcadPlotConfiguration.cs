namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A named plot configuration of the drawing.
    /// </summary>
    [ComImport]
    [Guid("1A6555AB-59F2-543E-8C18-7C4852E9355F")]
    public interface IAcadPlotConfiguration : IAcadObject
    {    }
}
