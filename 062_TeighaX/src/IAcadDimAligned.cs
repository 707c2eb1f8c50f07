/*
 * Reads an aligned dimension's arrowhead, dimension line and extension line settings over COM,
 * beyond the text height its base interface gives.
 */
namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// An aligned dimension.
    /// </summary>
    [ComImport]
    [Guid("9B26B54F-A865-5EA6-99D3-3720F0C790EF")]
    public interface IAcadDimAligned : IAcadDimension
    {
        AcDimArrowheadType Arrowhead1Type { get; }

        double ArrowheadSize { get; }

        double DimensionLineExtend { get; }

        /// <summary>
        /// True hides the first extension line.
        /// </summary>
        bool ExtLine1Suppress { get; }

        bool ExtLine2Suppress { get; }

        double ExtensionLineExtend { get; }

        double ExtensionLineOffset { get; }
    }
}
