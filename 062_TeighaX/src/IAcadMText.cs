/*
 * Reads a paragraph text over COM; AttachmentPoint tells which of nine box positions the insertion
 * point marks.
 */
namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A paragraph text.
    /// </summary>
    [ComImport]
    [Guid("E8D8612D-7BD2-5D9B-B3AD-249DEABCBFD3")]
    public interface IAcadMText : IAcadEntity
    {
        string TextString { get; }

        object InsertionPoint { get; }

        double Height { get; }

        double Rotation { get; }

        AcAttachmentPoint AttachmentPoint { get; }
    }
}
