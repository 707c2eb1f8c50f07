/*
 * Reads a block insert over COM: the inserted block's name, its insertion point, rotation and one
 * scale factor per axis.
 */
namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// An insert of a block.
    /// </summary>
    [ComImport]
    [Guid("4ED2CE5E-AC5E-570B-88D7-65C2BCA86629")]
    public interface IAcadBlockReference : IAcadEntity
    {
        object InsertionPoint { get; }

        string Name { get; }

        double Rotation { get; }

        double XScaleFactor { get; }

        double YScaleFactor { get; }

        double ZScaleFactor { get; }
    }
}
