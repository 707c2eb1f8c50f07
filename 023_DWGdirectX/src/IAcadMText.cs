/*
 * COM view of a paragraph text entity: its text, height, rotation and where it sits on its
 * insertion point.
 */
namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A paragraph text.
    /// </summary>
    [ComImport]
    [Guid("9A126D98-A108-59FB-AA83-BE4F467FD7B6")]
    public interface IAcadMText : IAcadEntity
    {
        double Height { get; set; }

        AcAttachmentPoint AttachmentPoint { get; set; }

        string TextString { get; set; }

        double Rotation { get; set; }
    }
}
