/*
 * Reads a rotated dimension's arrowhead, dimension line and extension line settings over COM; the
 * aligned dimension declares the same members separately.
 */
namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A rotated (linear) dimension.
    /// </summary>
    [ComImport]
    [Guid("1E27DC25-3440-5310-87A5-05E2BA8D0DE4")]
    public interface IAcadDimRotated : IAcadDimension
    {
        /// <summary>
        /// Only the first arrowhead's type can be read through this interface.
        /// </summary>
        AcDimArrowheadType Arrowhead1Type { get; }

        double ArrowheadSize { get; }

        double DimensionLineExtend { get; }

        bool ExtLine1Suppress { get; }

        bool ExtLine2Suppress { get; }

        double ExtensionLineExtend { get; }

        double ExtensionLineOffset { get; }
    }
}
