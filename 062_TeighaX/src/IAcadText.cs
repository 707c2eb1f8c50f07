/*
 * Reads a single line text over COM; which of InsertionPoint and TextAlignmentPoint anchors the
 * text depends on Alignment.
 */
namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A single line text.
    /// </summary>
    [ComImport]
    [Guid("84F77FDC-6420-52F5-B594-86309DD139A7")]
    public interface IAcadText : IAcadEntity
    {
        string TextString { get; }

        object InsertionPoint { get; }

        object TextAlignmentPoint { get; }

        double Height { get; }

        /// <summary>
        /// Width factor applied to the text's characters.
        /// </summary>
        double ScaleFactor { get; }

        double Rotation { get; }

        AcAlignment Alignment { get; }
    }
}
