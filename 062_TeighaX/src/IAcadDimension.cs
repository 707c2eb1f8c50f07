/*
 * Base of the aligned and rotated dimension interfaces, giving only the text height they share.
 */
namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A dimension.
    /// </summary>
    [ComImport]
    [Guid("46963EB8-EE19-56EC-826D-0FC5051DF4B4")]
    public interface IAcadDimension : IAcadEntity
    {
        double TextHeight { get; }
    }
}
